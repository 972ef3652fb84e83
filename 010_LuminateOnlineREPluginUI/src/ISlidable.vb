''' <summary>
''' Interface to slide and resize the control at changes to the data module.
''' </summary>
Public Interface ISlidable

    ''' <summary>
    ''' Slides the control to make visible or invisible
    ''' </summary>
    Sub OnResize(ByVal e As System.EventArgs)

    ''' <summary>
    ''' Toggles the add control to make it visible or invisible.
    ''' </summary>
    Event Toggle()

    ''' <summary>
    ''' Slides the Add Control to be visible or invisible.
    ''' </summary>
    ''' <param name="show">True if showing, false if hiding</param>
    Event SlideMe(ByVal show As Boolean)
End Interface
