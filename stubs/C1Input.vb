' Stand-in for the commercial control library C1.Win.C1Input, which can't be had here: its button and
' text box are the WinForms ones, with the members that the forms set.
Imports System.ComponentModel

Namespace C1.Win.C1Input

    Public Enum VisualStyle
        Classic
        Office2007Blue
    End Enum

    Public Class C1Button
        Inherits Button
        Implements ISupportInitialize

        Public Property VisualStyleBaseStyle As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1TextBox
        Inherits TextBox
        Implements ISupportInitialize

        ''' <summary>True when the text is not bound to a data source; the stand-in binds none.</summary>
        Public Property TextDetached As Boolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
