Class AxHostTabPage
Inherits TabPage

    'EndInit will force constructor of the hosted control,
    'which may make calls to Windows Forms, however, since the
    'TabPage has been created, but not inserted yet, Windows
    'Forms on current thread will call SetVisible. Since TabControl
    'shows its current page and hides the other pages, immediately
    'after EndInit, another TabPage may become current page or one
    'of tabpages may appear visible. Thus, host control may appear
    'on the wrong page. In order to avoid this, an AxHost inside 
    'tabpage should be a place holder until EndInit on tabpage is 
    'completed.
    Private _layoutResumed As Boolean = False

    ''' <summary>
    ''' Until then, visibility requests are dropped rather than queued, and the page keeps its
    ''' current visibility.
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        'only layout if EndInit has been completed
        If _layoutResumed Then
            MyBase.SetVisibleCore(value)
        End If
    End Sub

    ''' <summary>
    ''' This hides rather than overrides Control.ResumeLayout, so the flag is set only when called
    ''' through an AxHostTabPage reference.
    ''' </summary>
    Public Sub ResumeLayout(ByVal performLayout As Boolean)
        _layoutResumed = True
        MyBase.ResumeLayout(performLayout)
    End Sub

End Class
