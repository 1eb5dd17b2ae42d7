' Concrete data-attribute class that adds no members to tAbstractDataAttribute.
Option Strict Off
Option Explicit On

Namespace SCL_Processor3_1_DraftVersion
    Public Class tBDA
        Inherits tAbstractDataAttribute

    End Class
End Namespace
