' Stand-in for stdole (OLE Automation): the font object that text symbols take.
Namespace stdole

    Public Interface IFontDisp
        Property Name As String
        Property Size As Decimal
    End Interface

    Public Class StdFont
        Implements IFontDisp
        Public Property Name As String = "MS Sans Serif" Implements IFontDisp.Name
        Public Property Size As Decimal = 8 Implements IFontDisp.Size
    End Class

    Public Class StdFontClass
        Inherits StdFont
    End Class

End Namespace
