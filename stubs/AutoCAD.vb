' Stand-in for AutoCAD's automation ("AutoCAD.Application"), which can't be had here: only the
' members DWGIndexer calls late bound. Open reads the file as ASCII DXF, whatever its extension.
Imports System.Runtime.InteropServices

Namespace Global.AutoCAD

    <ProgId("AutoCAD.Application")>
    Public Class AcadApplication
        Public ReadOnly Property Documents As New AcadDocuments

        ''' <summary>
        ''' Empty here; AutoCAD's Quit ends the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class AcadDocuments
        ''' <summary>
        ''' Reads the layers of TABLES, the blocks of BLOCKS with their entities and the entities of
        ''' ENTITIES (group 67 = 1: paper space). A file that isn't DXF text fails to open.
        ''' </summary>
        Public Function Open(Name As String, Optional [ReadOnly] As Object = Nothing) As AcadDocument
            Dim lines() As String = IO.File.ReadAllLines(Name)
            Dim doc As New AcadDocument
            Dim sSection As String = "", sKind As String = ""
            Dim block As AcadBlock = Nothing, item As Object = Nothing
            Dim iCode As Integer
            If lines.Length < 2 OrElse lines(1).Trim <> "SECTION" Then Throw New COMException("Cannot open " & Name & ": not a drawing file")
            For i As Integer = 0 To lines.Length - 2 Step 2
                If Not Integer.TryParse(lines(i).Trim, iCode) Then Throw New COMException("Cannot open " & Name & ": bad group code on line " & (i + 1))
                Dim sValue As String = lines(i + 1).Trim
                If iCode = 0 Then
                    sKind = sValue
                    item = Nothing
                    If sValue = "ENDSEC" Then sSection = ""
                    If sSection = "TABLES" AndAlso sValue = "LAYER" Then
                        item = New AcadLayer
                        doc.Layers.Add(item)
                    ElseIf sSection = "BLOCKS" AndAlso sValue = "BLOCK" Then
                        block = New AcadBlock
                        item = block
                        doc.Blocks.Add(block)
                    ElseIf sValue = "ENDBLK" Then
                        block = Nothing
                    ElseIf block IsNot Nothing OrElse sSection = "ENTITIES" Then
                        item = New AcadEntity(sValue)
                        If block IsNot Nothing Then block.Add(item) Else doc.ModelSpace.Add(item)
                    End If
                ElseIf iCode = 2 AndAlso sKind = "SECTION" Then
                    sSection = sValue
                ElseIf iCode = 2 AndAlso (TypeOf item Is AcadLayer OrElse TypeOf item Is AcadBlock) Then
                    item.Name = sValue
                ElseIf iCode = 2 AndAlso sKind = "INSERT" AndAlso item IsNot Nothing Then
                    ' Takes the name as written; AutoCAD's EffectiveName gives a dynamic block
                    ' reference its original block's name rather than the anonymous one.
                    item.EffectiveName = sValue
                ElseIf iCode = 1 AndAlso TypeOf item Is AcadEntity Then
                    item.TextString = sValue
                ElseIf iCode = 67 AndAlso sValue = "1" AndAlso block Is Nothing AndAlso item IsNot Nothing Then
                    doc.ModelSpace.Remove(item)
                    doc.PaperSpace.Add(item)
                End If
            Next
            Return doc
        End Function
    End Class

    Public Class AcadDocument
        Public ReadOnly Property Layers As New List(Of AcadLayer)
        Public ReadOnly Property Blocks As New List(Of AcadBlock)
        Public ReadOnly Property ModelSpace As New List(Of AcadEntity)
        Public ReadOnly Property PaperSpace As New List(Of AcadEntity)

        ''' <summary>
        ''' Empty here, and SaveChanges is ignored; AutoCAD's Close closes the drawing.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
        End Sub
    End Class

    Public Class AcadLayer
        Public Property Name As String
    End Class

    ''' <summary>A block definition and the entities inside it; a name starting with * is a layout.</summary>
    Public Class AcadBlock
        Inherits List(Of AcadEntity)
        Public Property Name As String = ""

        Public ReadOnly Property IsLayout As Boolean
            Get
                ' Judged by name in this stub, so anonymous blocks such as *U1 count as layouts,
                ' while AutoCAD gives them IsLayout False.
                Return Name.StartsWith("*")
            End Get
        End Property
    End Class

    Public Class AcadEntity
        Public ReadOnly Property ObjectName As String
        Public Property TextString As String = ""
        Public Property EffectiveName As String = ""

        Public Sub New(sDxfName As String)
            Select Case sDxfName
                Case "TEXT" : ObjectName = "AcDbText"
                Case "MTEXT" : ObjectName = "AcDbMText"
                Case "INSERT" : ObjectName = "AcDbBlockReference"
                Case Else : ObjectName = "AcDb" & sDxfName
            End Select
        End Sub
    End Class

End Namespace
