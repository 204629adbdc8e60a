' Translates English error messages into Japanese when the current culture's name starts with
' "ja", and returns any other message unchanged. The lookup table is built on the first Translate
' call and then reused, so the culture is read only once. Other code passes its literal English
' text through Translate before putting it in an exception.
Namespace C1.C1Zip
Friend Class Localizer
 
  ''' <summary>
  ''' The private constructor means no instances are created; everything is reached through the
  ''' shared members.
  ''' </summary>
  Private Sub New()
  End Sub
 
  ''' <summary>
  ''' Returns the table's translation of s, or s itself when there is none. The "{0}" placeholders
  ''' are kept in the translated text, so callers can still format the result afterwards. For
  ''' example, "Read not supported." comes back in Japanese under "ja-JP" and unchanged under
  ''' "en-US".
  ''' </summary>
  Friend Shared Function Translate(ByVal s As String) As String
    ' This is a lazy load. If the culture changes later, the table is not rebuilt unless
    ' LoadTranslations is called again.
    If msgTable Is Nothing Then LoadTranslations()
    ' The Hashtable indexer returns Nothing for a missing key, which sends control to the fallback
    ' branch. A Nothing key makes the Hashtable throw ArgumentNullException.
    Dim t As String = TryCast(msgTable(s), String)
    If t Is Nothing Then
      Return s
    Else
      Return t
    End If
  End Function
 
  ''' <summary>
  ''' Holds Nothing until the first load, and stays empty afterwards when the culture is not
  ''' Japanese.
  ''' </summary>
  Private Shared msgTable As System.Collections.Hashtable
 
  Friend Shared Sub LoadTranslations()
    ' The table is created before the culture check, so an empty table still marks loading as done
    ' and Translate does not retry it.
    msgTable = New System.Collections.Hashtable()
    Dim language As String = System.Globalization.CultureInfo.CurrentCulture.Name
    ' The prefix test matches both "ja" and region names such as "ja-JP".
    If Not language.StartsWith("ja") Then
      Return
    End If
    ' Keys must match the callers' strings exactly, including trailing ": " and spaces.
    ' Hashtable.Add throws on a duplicate key, so each key can appear only once.
    msgTable.Add("Bad parameters in call to Adler.update.", "Adler.update 呼び出しにおける不正なパラメータです。")
    msgTable.Add("Bad parameters in call to CRC32.update.", "CRC32.update 呼び出しにおける不正なパラメータです。")
    msgTable.Add("baseStream must be writable stream.", "baseStream は書き込み可能なストリームでなければなりません。")
    msgTable.Add("C1ZStreamReader needs a readable stream.", "C1ZStreamReader には読み込み可能なストリームが必要です。")
    msgTable.Add("Cannot find entry '{0}'.", "エントリ'{0}'を見つけることができません。")
    msgTable.Add("Cannot overwrite hidden file.", "隠しファイルに上書きできません。")
    msgTable.Add("Cannot overwrite read-only file.", "読み取り専用のファイルに上書きできません。")
    msgTable.Add("Cannot overwrite system file.", "システムファイルに上書きできません。")
    msgTable.Add("Can't add a zip file to itself.", "Zip ファイルにそれ自身を追加できません。")
    msgTable.Add("Can't extract entry over parent zip file.", "親の Zip ファイル外にエントリを抽出できません。")
    msgTable.Add("Can't write data after call to Finish().", "Finish() 呼び出しの後にデータを書き込むことはできません。")
    msgTable.Add("Central dir not found.", "中央のディレクトリが見つかりません。")
    msgTable.Add("Compression method not supported by C1Zip.", "C1Zip がサポートしない圧縮方法です。")
    msgTable.Add("Disk spanning not supported.", "ディスク分割機能はサポートしていません。")
    msgTable.Add("Error deflating: ", "deflate 中のエラーです。")
    msgTable.Add("Error extracting entry from Zip file.", "Zip ファイルからのエントリの抽出エラーです。")
    msgTable.Add("Error inflating: ", "inflate 中のエラーです。")
    msgTable.Add("Error reading data from Zip file (file may be corrupted).", "Zip ファイルからのデータ読み込みエラーです（ファイルが壊れています）。")
    msgTable.Add("Error writing data to Zip file (file may be corrupted).", "Zip ファイルへのデータ書き込みエラーです（ファイルが壊れています）。")
    msgTable.Add("Failed to initialize compressed stream.", "圧縮されたストリームの初期化に失敗しました。")
    msgTable.Add("File not found: '{0}'.", "ファイルが見つかりません: '{0}'")
    msgTable.Add("Invalid destination folder: ", "展開先フォルダが不正です。")
    msgTable.Add("Invalid index or entry name.", "インデックスまたはエントリ名が不正です。")
    msgTable.Add("Invalid password: can't decrypt data.", "パスワードが不正です：データを復号化できません。")
    msgTable.Add("Password not set: can't decrypt data.", "パスワードが設定されていません：データを復号化できません。")
    msgTable.Add("Read not supported.", "読み込みはサポートされていません。")
    msgTable.Add("Seek not supported. ", "シークはサポートされていません。")
    msgTable.Add("SetLength not supported.", "SetLength はサポートされていません。")
    msgTable.Add("This is not a Zip file (wrong signature).", "これは Zip ファイルではありません（不正な署名）。")
    msgTable.Add("Write not supported.", "書き込みはサポートされていません。")
    msgTable.Add("Zip file format unrecognized (bytesBeforeZip != 0).", "Zip ファイルの書式が認識できません（bytesBeforeZip が０ではありません）")
    msgTable.Add("Zip file is corrupted (wrong comment size).", "Zip ファイルが壊れています（不正なコメントサイズ）。")
    msgTable.Add("Zip file is corrupted (wrong entry comment size).", "Zip ファイルが壊れています（不正なエントリコメントのサイズ）。")
    msgTable.Add("Zip file is corrupted (wrong entry headers).", "Zip ファイルが壊れています（不正なエントリヘッダ）。")
    msgTable.Add("Zip file is corrupted (wrong entry name size).", "Zip ファイルが壊れています（不正なエントリ名のサイズ）。")
    msgTable.Add("Zip file is corrupted (wrong header size).", "Zip ファイルが壊れています（不正なヘッダサイズ）。")
  End Sub
End Class
End Namespace
