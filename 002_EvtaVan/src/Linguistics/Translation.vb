' Stores localized strings as rows of form, control, text and language in a DataTable, and looks
' them up by all three keys through a default indexed property. AddControl only appends, so rows
' arrive in the order the loader supplies them and duplicates are kept. The small wControl, wForm
' and wControls classes hold names and texts but take no part in the lookup.
Imports System.Data

Namespace Linguistics
    ''' <summary>
    ''' Lookups compare the Language column to these member names, such as French, so the string
    ''' file must use the same spellings.
    ''' </summary>
    Public Enum Languages
        English = 0
        French = 1
        German = 2
    End Enum

    ' Объект wControl - элемент управления формы 
    Public Class wControl
        Private wName As String
        Private wText As String

        Public Sub New(ByVal iName As String, ByVal iText As String)
            wName = iName
            wText = iText
        End Sub

        Public Property Name() As String
            Get
                Return wName
            End Get
            Set(ByVal Value As String)
                wName = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return wText
            End Get
            Set(ByVal Value As String)
                wText = Value
            End Set
        End Property
    End Class

    ' Объект wControls - коллекция элементов управления конкретной формы 
    Public Class wControls
        Inherits CollectionBase

        Private iControl As wControl
        Public Sub Add(ByVal Control As wControl)
            Me.List.Add(Control)
        End Sub
    End Class

    ' Объект wForm - форма  
    Public Class wForm
        Private wName As String
        Public Controls As wControls

        Public Sub New(ByVal iName As String)
            wName = iName
        End Sub

        Public Property Name() As String
            Get
                Return wName
            End Get
            Set(ByVal Value As String)
                wName = Value
            End Set
        End Property
    End Class

    ' Объект Translation - вспомогательный класс 
    Public Class Translation
        Private Dt As DataTable
        Private Col As DataColumn
        Private FoundRows() As DataRow
        Public Sub New()
            Dt = New DataTable
            Col = New DataColumn("Form", Type.GetType("System.String"))
            Dt.Columns.Add(Col)
            Col = New DataColumn("Control", Type.GetType("System.String"))
            Dt.Columns.Add(Col)
            Col = New DataColumn("Text", Type.GetType("System.String"))
            Dt.Columns.Add(Col)
            Col = New DataColumn("Language", Type.GetType("System.String"))
            Dt.Columns.Add(Col)
        End Sub

        Public Sub AddControl(ByVal FormName As String, ByVal ControlName As String, ByVal Text As String, ByVal Language As String)
            Dim newrow As DataRow = Dt.NewRow
            newrow("Form") = FormName
            newrow("Control") = ControlName
            newrow("Text") = Text
            newrow("Language") = Language
            Dt.Rows.Add(newrow)
        End Sub
        ''' <summary>
        ''' Because this is the default property, a Translation instance is indexed directly as
        ''' Translation(language, form, control).
        ''' </summary>
        Default Public ReadOnly Property Text(ByVal Language As Languages, ByVal Form As String, ByVal Control As String) As String
            Get
                Dim Result As String
                Dim myRow As DataRow
                ' Single quotes are doubled for the filter syntax, so a control named lbl'A
                ' becomes 'lbl''A'. The language needs no escaping because enum names contain no
                ' quotes.
                Dim FilterStr As String = "Language = '" & Language.ToString & "' AND Form = '" & Replace(Form, "'", "''") & "' AND Control = '" & Replace(Control, "'", "''") & "'"
                FoundRows = Dt.Select(FilterStr)
                ' When several rows match, the one visited last wins; when none match, Result
                ' stays Nothing and that is returned.
                For Each myRow In FoundRows
                    Result = CStr(myRow("Text"))
                Next
                Return Result
            End Get
        End Property
    End Class
End Namespace
