Partial Public Class OutlookRibbon

    ' The add-in that made this ribbon; every callback works through it.
    Private fThisAddin As ThisAddIn

End Class
