Imports System.IO

Namespace Global.BELVIFEN_rsa
    ''' <summary>
    ''' 核分檔(.ans):第一行為標準答案的檔名,以逗號分隔
    ''' </summary>
    Public Class anw
        Public SrcFile As String

        Public ReadOnly Property files As String
            Get
                ' The file is reread on every access, and only its trimmed first line is returned.
                Return File.ReadAllLines(SrcFile, System.Text.Encoding.UTF8)(0).Trim
            End Get
        End Property
    End Class
End Namespace
