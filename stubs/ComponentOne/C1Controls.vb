' Stand-in for the ComponentOne WinForms controls that the progress window uses, not the vendor's code: the
' vendor's package is not served, so these are a plain Button and a plain Label.

Namespace C1Input

    Public Enum VisualStyle
        Office2007Blue
    End Enum

    Public Class C1Button
        Inherits System.Windows.Forms.Button

        ''' <summary>
        ''' Kept for the designer; a plain button draws in the system's style.
        ''' </summary>
        Public Property VisualStyleBaseStyle As VisualStyle
    End Class

End Namespace

Namespace C1SuperTooltip

    Public Class C1SuperLabel
        Inherits System.Windows.Forms.Label
    End Class

End Namespace
