Imports System.IO

''' <summary>
''' Points |DataDirectory| at the site's database (src/App_Data), so VOL, BLL and the stand-ins read
''' and write the data the running site serves. Test classes that use it take it as IClassFixture.
''' </summary>
Public Class Banco
    Public Shared ReadOnly Pasta As String = AcharPasta()

    Public Sub New()
        AppDomain.CurrentDomain.SetData("DataDirectory", Pasta)
    End Sub

    Private Shared Function AcharPasta() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While d IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(d.FullName, "src", "App_Data"))
            d = d.Parent
        End While
        Return Path.Combine(d.FullName, "src", "App_Data") & Path.DirectorySeparatorChar
    End Function
End Class
