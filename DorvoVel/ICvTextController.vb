''' <summary>
''' Implemented by components that work on the subtitle text controller.
''' </summary>
Interface ICvTextController
    Property TextController As TextControl.CvTextControl
End Interface
