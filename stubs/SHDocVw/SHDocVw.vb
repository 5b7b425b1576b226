' Stands in for the SHDocVw COM library (Internet Explorer automation): only the types that the
' suite's code names. 010 creates an InternetExplorerClass, holds it as IWebBrowserApp and quits it, nothing more.
Public Interface IWebBrowserApp
End Interface

Public Class InternetExplorerClass
    Implements IWebBrowserApp

    Public Sub Quit()
    End Sub
End Class
