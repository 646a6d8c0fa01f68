Imports System.Xml.Serialization

''' <summary>
''' The base params file (base_params.xml, root element xwcg) as dev_readBaseParams reads it through
''' HelpersBrileVia.Data.XMLtoGeneric. The type attributes are read as text into the temp* members and
''' parsed into the enum members by the page.
''' </summary>
Public Class BaseParams

    Public Class Enums

        ''' <summary>Input rows are 1 to 9 (only they are saved), separator rows from 10.</summary>
        Public Enum xwcg_param_type
            NotSet = 0
            TextBox = 1
            Password = 2
            TextArea = 3
            CheckBox = 4
            DropDownList = 5
            EmptySeparatorRow = 10
            LineSeparatorRow = 11
            TextSeperator = 12
        End Enum

        Public Enum xwcg_baseparams_radiobox_type
            NotSet = 0
            Always = 1
            DontUseIfExists = 2
            UseIfDoesNotExists = 3
            PhoneValue = 4
            DefaultValue = 5
        End Enum

        Public Enum xwcg_param_data_type
            NotSet = 0
            [String] = 1
            [Integer] = 2
            [Boolean] = 3
        End Enum

    End Class

    Public Class xwcg_params
        <XmlArray("RadioBoxes"), XmlArrayItem("RadioBox")>
        Public Property RadioBoxes As New List(Of xwcg_radiobox)

        <XmlArray("Groups"), XmlArrayItem("Group")>
        Public Property Groups As New List(Of xwcg_group)
    End Class

    Public Class xwcg_radiobox
        <XmlAttribute("Type")>
        Public Property tempType As String

        <XmlIgnore>
        Public Property Type As Enums.xwcg_baseparams_radiobox_type

        <XmlAttribute>
        Public Property Enabled As Boolean
    End Class

    ''' <summary>
    ''' One tab. The AccountManagment group is the template of the per-account tabs, which the page
    ''' makes with Clone (a shallow copy: the clones share the param and codec lists).
    ''' </summary>
    Public Class xwcg_group
        Implements ICloneable

        Public Class xwcg_codec
            <XmlAttribute>
            Public Property Code As Integer

            <XmlAttribute>
            Public Property Name As String

            <XmlAttribute>
            Public Property Enabled As Boolean

            <XmlAttribute>
            Public Property Position As Integer
        End Class

        <XmlAttribute>
        Public Property GroupId As String

        <XmlAttribute>
        Public Property GroupLabel As String

        <XmlIgnore>
        Public Property ID As String

        <XmlArray("Params"), XmlArrayItem("Param")>
        Public Property Params As New List(Of xwcg_param)

        <XmlArray("AudioCodecs"), XmlArrayItem("Codec")>
        Public Property AudioCodecs As New List(Of xwcg_codec)

        <XmlArray("VideoCodecs"), XmlArrayItem("Codec")>
        Public Property VideoCodecs As New List(Of xwcg_codec)

        <XmlIgnore>
        Public Property IsAccountManagment As Boolean

        <XmlIgnore>
        Public Property AccountManagmentIndex As Integer

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' One row. Value is "name=default value" for input rows and the text of a TextSeperator row; a
    ''' text area's starting text is the element's CDATA.
    ''' </summary>
    Public Class xwcg_param
        <XmlAttribute("Type")>
        Public Property tempType As String

        <XmlIgnore>
        Public Property Type As Enums.xwcg_param_type

        <XmlAttribute("DataType")>
        Public Property tempDataType As String

        <XmlIgnore>
        Public Property DataType As Enums.xwcg_param_data_type

        <XmlAttribute>
        Public Property Label As String

        <XmlAttribute>
        Public Property Value As String

        <XmlText>
        Public Property CDATA As String

        <XmlIgnore>
        Public Property ParamName As String

        <XmlIgnore>
        Public Property ParamValue As String

        <XmlAttribute>
        Public Property Width As Integer

        <XmlAttribute>
        Public Property Height As Integer

        <XmlAttribute>
        Public Property MaxLength As Integer

        ''' <summary>0: the skip radios, 1: one skip check box, 2: no choice (always saved).</summary>
        <XmlAttribute>
        Public Property DisableRadio As Integer

        ''' <summary>The Name of the list a DropDownList row shows.</summary>
        <XmlAttribute>
        Public Property XWCGList As String
    End Class

    Public Class xwcg_list
        Public Class xwcg_listitem
            <XmlAttribute>
            Public Property Text As String

            <XmlAttribute>
            Public Property Value As String
        End Class

        <XmlAttribute>
        Public Property Name As String

        <XmlElement("ListItem")>
        Public Property ListItems As New List(Of xwcg_listitem)
    End Class

    Public Property Params As New xwcg_params

    <XmlArray("Lists"), XmlArrayItem("List")>
    Public Property Lists As New List(Of xwcg_list)

End Class
