Module Program
    Public Sub Main()
        Application.Run(CreateScreen())
    End Sub

    ''' <summary>
    ''' Reads the settings into the MyFunctions globals and opens the screen on the configured branch and voucher type.
    ''' </summary>
    Public Function CreateScreen() As POUpdtVPAY
        Dim settings = ConfigurationManager.AppSettings
        dsnCompStr = ConfigurationManager.ConnectionStrings("dsnComp").ConnectionString
        dsnCompType = settings("dsnCompType")
        sYearTag = settings("sYearTag")
        sUserId = Environment.UserName
        CreateScreen = New POUpdtVPAY
        CreateScreen.brancode.Text = settings("brancode")
        CreateScreen.vochtype.Text = settings("vochtype")
    End Function
End Module
