' Stand-in for AutoCAD's ActiveX types: AutoCAD itself is not here. It holds only the members that
' NTS calls, keeps its drawing in memory and writes to standard output what a user would see in
' AutoCAD. A new drawing is opened from a template file in the working folder, one entity a line:
' type,layer,text override (e.g. "DIMENSION,0,3 1/2" or "LINE,0").
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' GetObject returns the last AcadApplication constructed until Quit clears it. A document's
''' entities come only from the template text. Selection sets, layers and menu groups are plain
''' lists, so no real drawing or menu is read or written.
''' </summary>
Public Enum AcSelect
    acSelectionSetAll
End Enum

Public Enum AcWindowState
    acMax
End Enum

Public Enum AcMenuFileType
    acMenuFileCompiled
    acMenuFileSource
End Enum

Public Module RunningObjects
    ''' <summary>
    ''' Serves GetObject(, progId) in the files that import AutoCAD, since there is no table of
    ''' running objects: it returns the AutoCAD that CreateObject started, or raises error 429 as
    ''' the runtime does where none runs or the ProgId is another.
    ''' </summary>
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If AcadApplication.Running Is Nothing OrElse String.Compare([Class], "AutoCAD.Application", True) <> 0 Then Err.Raise(429)
        Return AcadApplication.Running
    End Function
End Module

<ProgId("AutoCAD.Application")> _
Public Class AcadApplication
    Friend Shared Running As AcadApplication
    Public ReadOnly Documents As New AcadDocuments(Me)
    Public ReadOnly MenuGroups As New AcadMenuGroups(Me)
    Public ReadOnly MenuBar As New AcadMenuBar
    Public Visible As Boolean
    Public WindowState As AcWindowState

    Public Sub New()
        Running = Me
        Console.WriteLine("AutoCAD started")
    End Sub

    Public ReadOnly Property ActiveDocument() As AcadDocument
        Get
            Return Documents.Active
        End Get
    End Property

    Public Sub Quit()
        Running = Nothing
        Console.WriteLine("AutoCAD closed")
    End Sub
End Class

Public Class AcadDocuments
    Private ReadOnly mApplication As AcadApplication
    Private ReadOnly mDocuments As New List(Of AcadDocument)
    Friend Active As AcadDocument

    Friend Sub New(ByVal Application As AcadApplication)
        mApplication = Application
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mDocuments.Count
        End Get
    End Property

    Public Function Add(ByVal Template As String) As AcadDocument
        Active = New AcadDocument(mApplication)
        mDocuments.Add(Active)
        If File.Exists(Template) Then
            For Each line As String In File.ReadAllLines(Template)
                Dim fields() As String = line.Split(New Char() {","c}, 3)
                If fields(0).Trim() = "DIMENSION" Then
                    Active.Entities.Add(New AcadDimension With {.Layer = fields(1), .TextOverride = If(fields.Length > 2, fields(2), "")})
                ElseIf fields(0).Trim() <> "" Then
                    Active.Entities.Add(New AcadEntity With {.EntityName = fields(0).Trim(), .Layer = fields(1)})
                End If
            Next
        End If
        Console.WriteLine("Drawing" & mDocuments.Count & " opened from " & Template & " with " & Active.Entities.Count & " entities")
        Return Active
    End Function
End Class

Public Class AcadDocument
    Public ReadOnly Application As AcadApplication
    Public ReadOnly SelectionSets As New AcadSelectionSets(Me)
    Public ReadOnly Layers As New AcadLayers
    Public ReadOnly Utility As New AcadUtility
    Friend ReadOnly Entities As New List(Of AcadEntity)

    Friend Sub New(ByVal Application As AcadApplication)
        Me.Application = Application
    End Sub

    Public Function GetVariable(ByVal Name As String) As Object
        ' Only cmdactive is asked for, and no command runs in the stand-in.
        Return 0
    End Function

    ''' <summary>
    ''' AutoCAD runs the string as typed input, but this stub only prints it without its closing
    ''' carriage return, so a (load ...) sent here loads nothing.
    ''' </summary>
    Public Sub SendCommand(ByVal Command As String)
        Console.WriteLine("Command: " & Command.TrimEnd(vbCr(0)))
    End Sub
End Class

Public Class AcadUtility
    Public Sub Prompt(ByVal Message As String)
        Console.WriteLine(Message.Trim(vbCr(0), vbLf(0)))
    End Sub
End Class

Public Class AcadLayers
    Private ReadOnly mNames As New List(Of String)

    ''' <summary>
    ''' AutoCAD's Layers.Add returns the new or existing AcadLayer, but this stub returns nothing
    ''' and only records the name.
    ''' </summary>
    Public Sub Add(ByVal Name As String)
        If Not mNames.Contains(Name) Then mNames.Add(Name)
    End Sub
End Class

Public Class AcadEntity
    Public EntityName As String
    Public Layer As String
End Class

Public Class AcadDimension
    Inherits AcadEntity
    Public TextOverride As String
    Public TextColor As Integer = 256

    Public Sub New()
        EntityName = "DIMENSION"
    End Sub

    ''' <summary>
    ''' AutoCAD's Update redraws the entity, but this stub only prints the override, layer and
    ''' colour.
    ''' </summary>
    Public Sub Update()
        Console.WriteLine("Dimension """ & TextOverride & """: layer " & Layer & ", text colour " & TextColor)
    End Sub
End Class

Public Class AcadSelectionSets
    Implements IEnumerable
    Private ReadOnly mDocument As AcadDocument
    Friend ReadOnly Sets As New List(Of AcadSelectionSet)

    Friend Sub New(ByVal Document As AcadDocument)
        mDocument = Document
    End Sub

    Public Function Item(ByVal Name As String) As AcadSelectionSet
        Dim found As AcadSelectionSet = Sets.Find(Function(s) s.Name = Name)
        If found Is Nothing Then Throw New ArgumentException("No selection set named " & Name)
        Return found
    End Function

    Public Function Add(ByVal Name As String) As AcadSelectionSet
        If Sets.Exists(Function(s) s.Name = Name) Then Throw New ArgumentException("A selection set named " & Name & " already exists")
        Dim newSet As New AcadSelectionSet(mDocument, Name)
        Sets.Add(newSet)
        Return newSet
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Sets.GetEnumerator()
    End Function
End Class

Public Class AcadSelectionSet
    Implements IEnumerable
    Private ReadOnly mDocument As AcadDocument
    Private ReadOnly mSelected As New List(Of AcadEntity)
    Public ReadOnly Name As String

    Friend Sub New(ByVal Document As AcadDocument, ByVal Name As String)
        mDocument = Document
        Me.Name = Name
    End Sub

    Public Sub Delete()
        mDocument.SelectionSets.Sets.Remove(Me)
    End Sub

    ''' <summary>
    ''' acSelectionSetAll takes every entity of the drawing that passes the filter; the only group
    ''' code known here is 0, the entity type.
    ''' </summary>
    Public Sub [Select](ByVal Mode As AcSelect, ByVal Point1 As Object, ByVal Point2 As Object, ByVal FilterType() As Short, ByVal FilterData() As Object)
        For Each entity As AcadEntity In mDocument.Entities
            Dim passes As Boolean = True
            For i As Integer = 0 To FilterType.Length - 1
                If FilterType(i) = 0 AndAlso String.Compare(entity.EntityName, CStr(FilterData(i)), True) <> 0 Then passes = False
            Next
            If passes Then mSelected.Add(entity)
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mSelected.GetEnumerator()
    End Function
End Class

Public Class AcadMenuGroups
    Implements IEnumerable
    Private ReadOnly mApplication As AcadApplication
    Private ReadOnly mGroups As New List(Of AcadMenuGroup)

    Friend Sub New(ByVal Application As AcadApplication)
        mApplication = Application
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mGroups.Count
        End Get
    End Property

    ''' <summary>By position, or by the group's name.</summary>
    Public Function Item(ByVal Index As Object) As AcadMenuGroup
        If Not TypeOf Index Is String Then Return mGroups(CInt(Index))
        Dim found As AcadMenuGroup = mGroups.Find(Function(g) g.Name = CStr(Index))
        If found Is Nothing Then Throw New ArgumentException("No menu group named " & CStr(Index))
        Return found
    End Function

    ''' <summary>
    ''' Loads a menu file: its ***MENUGROUP= line names the group, and the first label after each
    ''' ***POP line names one of its menus.
    ''' </summary>
    Public Function Load(ByVal MenuFileName As String) As AcadMenuGroup
        Dim group As New AcadMenuGroup
        group.Menus.Bar = mApplication.MenuBar
        Dim inPopHeader As Boolean = False
        For Each line As String In File.ReadAllLines(MenuFileName)
            line = line.Trim()
            If line.StartsWith("***MENUGROUP=") Then group.Name = line.Substring(13)
            If inPopHeader AndAlso line.StartsWith("[") Then group.Menus.Names.Add(line.Trim("["c, "]"c))
            inPopHeader = line.StartsWith("***POP")
        Next
        mGroups.Add(group)
        Console.WriteLine("Menu group " & group.Name & " loaded from " & MenuFileName)
        Return group
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mGroups.GetEnumerator()
    End Function
End Class

Public Class AcadMenuGroup
    Public Name As String
    Public ReadOnly Menus As New AcadPopupMenus

    ''' <summary>
    ''' AutoCAD writes the menu group to a file of the given type, but this stub writes no file and
    ''' only prints the type.
    ''' </summary>
    Public Sub Save(ByVal MenuFileType As AcMenuFileType)
        Console.WriteLine("Menu group " & Name & " saved (" & MenuFileType.ToString() & ")")
    End Sub
End Class

Public Class AcadPopupMenus
    Friend ReadOnly Names As New List(Of String)
    Friend Bar As AcadMenuBar

    Public Sub InsertMenuInMenuBar(ByVal MenuName As String, ByVal Index As Object)
        If Not Names.Contains(MenuName) Then Throw New ArgumentException("No menu named " & MenuName)
        Bar.Menus.Insert(CInt(Index), MenuName)
        Console.WriteLine("Menu bar: " & String.Join(" | ", Bar.Menus.ToArray()))
    End Sub
End Class

Public Class AcadMenuBar
    ''' <summary>
    ''' The bar always starts with these seven names, not with the menus of a real AutoCAD session.
    ''' </summary>
    Friend ReadOnly Menus As New List(Of String)(New String() {"File", "Edit", "View", "Draw", "Dimension", "Window", "Help"})

    Public ReadOnly Property Count() As Integer
        Get
            Return Menus.Count
        End Get
    End Property
End Class
