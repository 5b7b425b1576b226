' Stands in for the SHDocVw COM library (Internet Explorer automation): only the types that the
' suite's code names. 010 creates an InternetExplorerClass and holds it as IWebBrowserApp, nothing more.
Public Interface IWebBrowserApp
End Interface

Public Class InternetExplorerClass
    Implements IWebBrowserApp
End Class
