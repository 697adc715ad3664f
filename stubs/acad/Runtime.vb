' Stand-in for the host's Autodesk.AutoCAD.Runtime API: only what the plug-ins call.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Autodesk.AutoCAD.Runtime

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    ''' <summary>Marks a method that LISP calls by its global name.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class LispFunctionAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    ''' <summary>Marks a method that runs as a command of the command line.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Enum LispDataType As Short
        [Double] = 5001
        Int16 = 5003
        Text = 5005
        ObjectId = 5006
        SelectionSet = 5007
        Int32 = 5010
        ListBegin = 5016
        ListEnd = 5017
        Nil = 5019
    End Enum

    ''' <summary>
    ''' A managed object over a native one. Here the native object is a GCHandle to the managed
    ''' contents, freed on Dispose when the wrapper owns it.
    ''' </summary>
    Public MustInherit Class DisposableWrapper
        Implements IDisposable

        Private m_pointer As IntPtr
        Private ReadOnly m_autoDelete As Boolean

        Protected Sub New(pointer As IntPtr, autoDelete As Boolean)
            m_pointer = pointer
            m_autoDelete = autoDelete
        End Sub

        Public ReadOnly Property UnmanagedObject As IntPtr
            Get
                Return m_pointer
            End Get
        End Property

        Public Shared Function Create(type As Type, pointer As IntPtr, autoDelete As Boolean) As DisposableWrapper
            Return CType(Activator.CreateInstance(type, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic,
                                                  Nothing, New Object() {pointer, autoDelete}, Nothing), DisposableWrapper)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_autoDelete AndAlso m_pointer <> IntPtr.Zero Then GCHandle.FromIntPtr(m_pointer).Free()
            m_pointer = IntPtr.Zero
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overrides Sub Finalize()
            Dispose()
        End Sub
    End Class

End Namespace
