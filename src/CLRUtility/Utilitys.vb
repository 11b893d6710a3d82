Namespace CLRUtility

    Public Class Utilitys

        ''' <summary>
        ''' Appends one line, made of a timestamp, a tab and the text, to
        ''' folder\subFolder\name_yyyyMMdd.txt, creating the folder when missing, so each day starts
        ''' a new file.
        ''' </summary>
        Public Shared Sub WriteErrorLogFile(ByVal folder As String, ByVal name As String, ByVal text As String, ByVal subFolder As String)
            Dim path As String = System.IO.Path.Combine(folder, subFolder)
            Directory.CreateDirectory(path)
            File.AppendAllText(System.IO.Path.Combine(path, name & "_" & Now.ToString("yyyyMMdd") & ".txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & text & vbCrLf)
        End Sub

    End Class

End Namespace
