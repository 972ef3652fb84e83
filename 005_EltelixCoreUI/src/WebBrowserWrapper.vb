''' <summary>
''' Attaches a customizer to a hosted web browser control to turn its context menus and keyboard
''' accelerators on or off; the one-argument constructor turns both off.
''' </summary>
Public Class WebBrowserWrapper

    Private moCust As Interop.WBCustomizer.WBCustomizerClass

    Sub New(ByRef oWebBrowser As AxMicrosoft.PIA.IE.ShDocVw.AxWebBrowser, _
            ByVal bEnableContextMenus As Boolean, _
            ByVal bEnableAllAccel As Boolean)

        moCust = New Interop.WBCustomizer.WBCustomizerClass
        moCust.WebBrowser = oWebBrowser.GetOcx()

        With moCust
            .EnableContextMenus = bEnableContextMenus
            .EnableAllAccelerators = bEnableAllAccel

            ' When all accelerators are turned off, F5 is also disabled on its own through a
            ' separate per-key call.
            If bEnableAllAccel = False Then
                Const VK_F5 As Short = 116

                .EnableAccelerator(VK_F5, 0, False)
            End If

        End With

    End Sub

    Sub New(ByRef oWebBrowser As AxMicrosoft.PIA.IE.ShDocVw.AxWebBrowser)

        Me.New(oWebBrowser, False, False)

    End Sub

End Class
