' Property-grid converter that limits a string property to a drop-down of the four pen-style
' constants on Principal, in the order SOLID_STYLE, DASH_STYLE, DOT_STYLE, DASDOT_STYLE. Because
' the list is exclusive, no other value can be entered.
Imports System.ComponentModel

Public Class PenStyleList
    Inherits StringConverter

    Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        Return New StandardValuesCollection(ListPenStyle)
    End Function

    Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Private Function ListPenStyle() As IList

        Return New Collection() From {Principal.SOLID_STYLE, Principal.DASH_STYLE, Principal.DOT_STYLE, Principal.DASDOT_STYLE}

    End Function

End Class
