Imports System.Windows.Forms



''' <summary>Stores configurable data attributes.</summary>

<Serializable>
Public Class cConf_DA
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>Configurable data attribute stores an instance of an enumeration which can be changed.</summary>
    Public Associated_enum As String = String.Empty

    ''' <summary>Names the configurable data attribute. MMS naming conventions are used i.e. '$' replaces '.', in the name: e.g. V$beh$q.</summary>
    Private m_Name As String = String.Empty

    ''' <summary>Configurable data attribute type is reported as per the ICD file.</summary>
    Public DA_FC As String = String.Empty
    ''' <summary>Configurable data attribute is configurable.</summary>
    Public Is_configurable As Boolean = False

    ''' <summary>Returns the ICD FILE LD/LN location which the configurable data attribute is configured under.</summary>
    Public DA_LN As String = String.Empty

    ''' <summary>Returns the ICD FILE LD which the configurable data attribute is configured under.</summary>
    Public DA_LD As String = String.Empty

    ''' <summary>Configurable data attribute base type is reported as per the ICD file.</summary>
    Public Datatype As enumBaseDataType = enumBaseDataType.UNKNOWN

    ''' <summary>Configurable data attribute default value as stored in the ICD file.</summary>
    Public Value As Object = Nothing


    ''' <summary>Configurable data attribute used in MCL operation (i.e. added to Report Blocks).</summary>
    Private m_Is_used As Boolean = False
    ''' <summary>Configurable data attribute used in MCL operation (i.e. added to Report Blocks).</summary>
    Public ReadOnly Property Used() As Boolean
        Get
            ' Read-only view of a flag that only the Name setter changes; it cannot be set
            ' independently of Name.
            Return m_Is_used
        End Get
    End Property

    ''' <summary>Configurable data attribute enumeration definition provided in the ICD file. Used in populating combo boxes in MCL operation.</summary>
    Public Enum_definition As New cEnumValues

    ''' <summary>Returns the configurable data attribute MMS name.</summary>
    Public ReadOnly Property MMS_ObjRef() As String
        Get
            ' Joins LD/LN$FC$Name and then turns every '.' in the whole string into '$', including
            ' dots in DA_LD or DA_LN; e.g. "PROT", "LLN0", "ST", "Beh.stVal" gives
            ' "PROT/LLN0$ST$Beh$stVal".
            Return (DA_LD & "/" & DA_LN & "$" & DA_FC & "$" & Name).Replace("."c, "$"c)
        End Get
    End Property
    ''' <summary>Names the configurable data attribute. MMS naming conventions are used i.e. '$' replaces '.', in the name: e.g. V$beh$q.</summary>
    Public Property Name() As String
        Set(NewValue As String)
            ' m_Name must be assigned first, because the next line tests the Name getter, which
            ' returns m_Name.
            m_Name = NewValue
            ' Used follows Name: assigning Nothing or String.Empty clears it, and any other text
            ' sets it.
            m_Is_used = CBool(Not String.IsNullOrEmpty(Name))
        End Set
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>Returns the full SCL name of the configurable data attribute.</summary>
    Public ReadOnly Property SCL_Name() As String
        Get
            ' Unlike MMS_ObjRef, this keeps the dots in Name and leaves out DA_FC, e.g.
            ' "PROT\LLN0\Beh.stVal".
            Return DA_LD & "\" & DA_LN & "\" & Name
        End Get
    End Property

    ''' <summary>Returns the ICD FILE LD/LN location which the configurable data attribute is configured under.</summary>
    Public ReadOnly Property SCL_Location() As String
        Get
            Return DA_LD & "\" & DA_LN
        End Get
    End Property

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function

    ''' <summary>Configurable data attribute enumeration definition provided in the ICD file. The enumeration is converted to two lists, enabling combo boxes to stores the enumeration: the index of the list entries correspond to the ordinals of the enumeration: e.g. 0, 1, 2, 3. </summary>
    <Serializable>
    Public Class cEnumValues
        Inherits cDeepCopy
        Implements ICloneable

        ''' <summary>Stores an enumeration description with an ordinal value.</summary>
        <Serializable>
        Private Class cEnumValue
            Inherits cDeepCopy
            Implements ICloneable

            ''' <summary>Stores an enumeration ordinal.</summary>
            Private m_Ordinal As Integer
            ''' <summary>Enumeration ordinal.</summary>
            Public ReadOnly Property Ordinal() As Integer
                Get
                    Return m_Ordinal
                End Get
            End Property

            ''' <summary>Stores an enumeration description.</summary>
            Private m_Tag As String
            ''' <summary>Enumeration description.</summary>
            Public ReadOnly Property Tag() As String
                Get
                    Return m_Tag
                End Get
            End Property

            ''' <summary>Enumeration description and ordinal combined: '%ordinal% - %description%'.</summary>
            Public ReadOnly Property TagWithOrdinal() As String
                Get
                    ' Display form "ordinal - tag", e.g. ordinal 2 and tag "blocked" give "2 -
                    ' blocked"; GetTag(String) and GetOrdinal match this exact text.
                    Return m_Ordinal.ToString & " - " & m_Tag
                End Get
            End Property

            ''' <summary>Creates an enumeration value.</summary>
            ''' <param name="Ordinal">Enumeration ordinal.</param>
            ''' <param name="Tag">Enumeration description.</param>
            Public Sub New(Ordinal As Integer, Tag As String)
                ' Ordinal and tag are fixed at construction and have no setters, so changing an
                ' entry means adding another one.
                m_Ordinal = Ordinal
                m_Tag = Tag
            End Sub

            ''' <summary>Allows instances of this class to be serialised.</summary>
            Public Function Clone() As Object Implements ICloneable.Clone
                Return CreateDeepClone()
            End Function
        End Class

        ''' <summary>Enumeration items consisting of ordinals and their associated descriptions.</summary>
        Private m_Items() As cEnumValue = {}

        ''' <summary>Adds an item to the enumeration.</summary>
        ''' <param name="Ordinal">Enumeration ordinal.</param>
        ''' <param name="Tag">Enumeration description.</param>
        Public Sub AddItem(Ordinal As Integer, Tag As String)
            ' Grows the array by one slot per call and keeps insertion order; duplicate ordinals
            ' or tags are stored, not rejected.
            Dim Index As Integer = m_Items.Length
            Array.Resize(m_Items, Index + 1)
            m_Items(Index) = New cEnumValue(Ordinal, Tag)
        End Sub

        ''' <summary>Returns an enumeration description using an input enumeration ordinal.</summary>
        ''' <param name="Ordinal">Enumeration ordinal.</param>
        Public Function GetTag(Ordinal As Integer) As String
            Dim EV As cEnumValue

            ' Linear scan; with repeated ordinals the first item added wins.
            For Each EV In m_Items
                If EV.Ordinal = Ordinal Then
                    Return EV.Tag
                End If
            Next

            ' An item whose tag is empty also returns String.Empty, so an empty result does not
            ' prove the ordinal is missing.
            Return String.Empty
        End Function

        ''' <summary>Returns an enumeration description using an input enumeration ordinal.</summary>
        ''' <param name="TagWithOrdinal">Enumeration ordinal with description i.e. '%ordinal% - %description%').</param>
        Public Function GetTag(TagWithOrdinal As String) As String
            Dim EV As cEnumValue

            For Each EV In m_Items
                ' Matches only the combined "ordinal - tag" text; a bare tag finds nothing here.
                If EV.TagWithOrdinal = TagWithOrdinal Then
                    Return EV.Tag
                End If
            Next

            Return String.Empty
        End Function


        ''' <summary>Returns an enumeration description and ordinal using an input enumeration ordinal.</summary>
        ''' <param name="Ordinal">Enumeration ordinal.</param>
        Public Function GetTagWithOrdinal(Ordinal As Integer) As String
            Dim EV As cEnumValue

            For Each EV In m_Items
                If EV.Ordinal = Ordinal Then
                    Return EV.TagWithOrdinal
                End If
            Next

            ' Here an empty result always means no match, since a found item yields at least
            ' "ordinal - ".
            Return String.Empty
        End Function

        ''' <summary>Returns an enumeration description and ordinal using an input enumeration description.</summary>
        ''' <param name="Tag">Enumeration description.</param>
        Public Function GetTagWithOrdinal(Tag As String) As String
            Dim EV As cEnumValue

            For Each EV In m_Items
                ' Only the bare tag is compared, and the first item with that tag wins when tags
                ' repeat.
                If EV.Tag = Tag Then
                    Return EV.TagWithOrdinal
                End If
            Next

            Return String.Empty
        End Function

        ''' <summary>Returns an enumeration ordinal using an input enumeration description.</summary>
        ''' <param name="Tag">Enumeration tag.</param>
        Public Function GetOrdinal(Tag As String) As Integer
            Dim EV As cEnumValue

            For Each EV In m_Items
                ' Accepts either the bare tag or the "ordinal - tag" form, so text read from a
                ' combo built with or without ordinals resolves to the same ordinal.
                If EV.Tag.Equals(Tag) Or EV.TagWithOrdinal.Equals(Tag) Then
                    Return EV.Ordinal
                End If
            Next

            ' Integer.MinValue marks no match; callers must check for it explicitly, because 0 is
            ' a valid ordinal.
            Return Integer.MinValue
        End Function

        ''' <summary>Populates a combo box for display to the user in MCL.</summary>
        ''' <param name="pCombo">Combo box control.</param>
        Public Sub BuildForDisplay(ByRef pCombo As ComboBox)
            ' Defaults to bare tags, which GetOrdinal and GetTagWithOrdinal(String) both accept.
            BuildForDisplay(pCombo, False)
        End Sub

        ''' <summary>Populates a combo box for display to the user in MCL.</summary>
        ''' <param name="pCombo">Combo box control.</param>
        ''' <param name="IncludeOrdinals">When True, ordinals are included in the combo box.</param>
        Public Sub BuildForDisplay(ByRef pCombo As ComboBox, IncludeOrdinals As Boolean)
            Dim EV As cEnumValue
            Dim Tag As String

            For Each EV In m_Items
                ' IIf evaluates both TagWithOrdinal and Tag for every item before choosing one.
                Tag = CStr(IIf(IncludeOrdinals, EV.TagWithOrdinal, EV.Tag))
                ' Appends to whatever the combo already holds and does not clear Items, so a
                ' second call lists every tag twice.
                pCombo.Items.Add(Tag)
            Next
        End Sub

        ''' <summary>Returns whether the enumeration is empty (which is occurs when a data attribute is not an enumeration).</summary>
        Public ReadOnly Property Empty() As Boolean
            Get
                ' True until the first AddItem call; there is no removal, so once filled the list
                ' stays non-empty.
                Return m_Items.Length = 0
            End Get
        End Property

        ''' <summary>Allows instances of this class to be serialised.</summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return CreateDeepClone()
        End Function

    End Class
End Class
