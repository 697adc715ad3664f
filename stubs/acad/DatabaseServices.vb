' Stand-in for the host's Autodesk.AutoCAD.DatabaseServices API: only what the plug-ins call, over
' one new drawing that holds what the parts need.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object

        Public Sub New(typeCode As Integer, Optional value As Object = Nothing)
            Me.TypeCode = CShort(typeCode)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & TypeCode & "," & Convert.ToString(Value, CultureInfo.InvariantCulture) & ")"
        End Function
    End Structure

    ''' <summary>A list of typed values; its native object is a GCHandle to that list.</summary>
    Public Class ResultBuffer
        Inherits DisposableWrapper
        Implements IEnumerable

        Private ReadOnly m_values As List(Of TypedValue)

        Public Sub New(ParamArray values As TypedValue())
            Me.New(Allocate(values), True)
        End Sub

        Friend Sub New(pointer As IntPtr, autoDelete As Boolean)
            MyBase.New(pointer, autoDelete)
            m_values = Contents(pointer)
        End Sub

        ''' <summary>A new native list of these values, owned by whoever takes the pointer.</summary>
        Friend Shared Function Allocate(values As IEnumerable(Of TypedValue)) As IntPtr
            Return GCHandle.ToIntPtr(GCHandle.Alloc(New List(Of TypedValue)(values)))
        End Function

        Friend Shared Function Contents(pointer As IntPtr) As List(Of TypedValue)
            Return CType(GCHandle.FromIntPtr(pointer).Target, List(Of TypedValue))
        End Function

        Public Sub Add(value As TypedValue)
            m_values.Add(value)
        End Sub

        Public Function AsArray() As TypedValue()
            Return m_values.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_values.GetEnumerator()
        End Function

        Public Overrides Function ToString() As String
            Return "(" & String.Join(",", m_values) & ")"
        End Function
    End Class

    ''' <summary>Names an object of the drawing by its handle.</summary>
    Public Structure ObjectId
        Friend ReadOnly Handle As Long

        Friend Sub New(handle As Long)
            Me.Handle = handle
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & Handle.ToString("X") & ")"
        End Function
    End Structure

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Class DBObject
        Public Property ObjectId As ObjectId
    End Class

    Public NotInheritable Class HostApplicationServices
        Public Shared Property WorkingDatabase As Database
    End Class

    ''' <summary>
    ''' A new drawing: layer "0", three linetypes, the annotation scales and two viewports, each
    ''' object under a handle numbered from 1 in the order they are made.
    ''' </summary>
    Public Class Database
        Private ReadOnly m_objects As New Dictionary(Of Long, DBObject)

        Public ReadOnly Property TransactionManager As TransactionManager
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property LinetypeTableId As ObjectId
        Public ReadOnly Property ObjectContextManager As ObjectContextManager

        Public Sub New()
            TransactionManager = New TransactionManager(Me)
            Dim layers As New LayerTable()
            LayerTableId = Add(layers)
            layers.Add("0", Add(New LayerTableRecord()))
            Dim linetypes As New LinetypeTable()
            LinetypeTableId = Add(linetypes)
            For Each name In {"ByBlock", "ByLayer", "Continuous"}
                linetypes.Add(name, Add(New LinetypeTableRecord()))
            Next
            Dim scales As New ObjectContextCollection()
            ' Only five scales here; a new drawing in the host lists many more annotation scales.
            For Each name In {"1:1", "1:2", "1:4", "1:10", "2:1"}
                scales.Add(New ObjectContext(name))
            Next
            ObjectContextManager = New ObjectContextManager(scales)
            For i = 1 To 2
                Add(New Viewport() With {.AnnotationScale = scales.First()})
            Next
        End Sub

        Private Function Add(value As DBObject) As ObjectId
            value.ObjectId = New ObjectId(m_objects.Count + 1)
            m_objects.Add(value.ObjectId.Handle, value)
            Return value.ObjectId
        End Function

        Friend Function GetObject(id As ObjectId) As DBObject
            Dim value As DBObject = Nothing
            If Not m_objects.TryGetValue(id.Handle, value) Then Throw New Exception("eInvalidObjectId")
            Return value
        End Function

        ''' <summary>The id of the object whose handle is this hexadecimal text, if there is one.</summary>
        Friend Function TryGetObjectId(handle As String, ByRef id As ObjectId) As Boolean
            Dim value As Long
            If Not Long.TryParse(handle, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, value) _
                OrElse Not m_objects.ContainsKey(value) Then Return False
            id = New ObjectId(value)
            Return True
        End Function
    End Class

    Public Class TransactionManager
        Private ReadOnly m_database As Database

        Friend Sub New(database As Database)
            m_database = database
        End Sub

        Public Function StartTransaction() As Transaction
            Return New Transaction(m_database)
        End Function
    End Class

    ''' <summary>Hands out the drawing's own objects: what is set on them stays.</summary>
    Public Class Transaction
        Implements IDisposable

        Private ReadOnly m_database As Database

        Friend Sub New(database As Database)
            m_database = database
        End Sub

        ''' <summary>
        ''' The mode is ignored, so an object opened ForRead can be changed here; the host throws
        ''' eNotOpenForWrite when such an object is modified.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return m_database.GetObject(id)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            Return m_database.GetObject(id)
        End Function

        Public Sub Commit()
        End Sub

        ''' <summary>
        ''' Empty, so the changes made through this transaction stay; in the host Abort undoes them.
        ''' </summary>
        Public Sub Abort()
        End Sub

        ''' <summary>
        ''' Disposing without Commit keeps every change here, whereas the host aborts an uncommitted
        ''' transaction when it is disposed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Records by name, names compared without case.</summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject

        Private ReadOnly m_records As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)

        Public Function Has(name As String) As Boolean
            Return m_records.ContainsKey(name)
        End Function

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                ' A missing name throws KeyNotFoundException here, while the host's table throws
                ' its own exception with eKeyNotFound.
                Return m_records(name)
            End Get
        End Property

        Friend Sub Add(name As String, id As ObjectId)
            m_records.Add(name, id)
        End Sub
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTableRecord
        Inherits DBObject
    End Class

    Public Class LayerTableRecord
        Inherits DBObject

        Private ReadOnly m_overrides As New Dictionary(Of Long, LayerViewportProperties)

        ''' <summary>This layer's overrides in one viewport: the same object each time.</summary>
        Public Function GetViewportOverrides(viewportId As ObjectId) As LayerViewportProperties
            If Not m_overrides.ContainsKey(viewportId.Handle) Then m_overrides(viewportId.Handle) = New LayerViewportProperties()
            Return m_overrides(viewportId.Handle)
        End Function
    End Class

    Public Class LayerViewportProperties
        Public Property Color As Colors.Color
        Public Property LinetypeObjectId As ObjectId
    End Class

    Public Class Viewport
        Inherits DBObject
        Public Property AnnotationScale As ObjectContext
    End Class

    Public Class ObjectContextManager
        Private ReadOnly m_scales As ObjectContextCollection

        Friend Sub New(scales As ObjectContextCollection)
            m_scales = scales
        End Sub

        Public Function GetContextCollection(name As String) As ObjectContextCollection
            Return If(String.Equals(name, "ACDB_ANNOTATIONSCALES", StringComparison.OrdinalIgnoreCase), m_scales, Nothing)
        End Function
    End Class

    Public Class ObjectContextCollection
        Inherits List(Of ObjectContext)
    End Class

    Public Class ObjectContext
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

End Namespace
