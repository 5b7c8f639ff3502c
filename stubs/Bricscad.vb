' Stand-in for BricsCAD, the host CAD program, which is not on this machine and is not rebuilt:
' the interop types that TelvaDex uses, and a plain application with one drawing that keeps the
' variables it is given.
Namespace BricscadApp
    Public Interface IAcadApplication
        ReadOnly Property Application As IAcadApplication
        ReadOnly Property Caption As String
        ReadOnly Property ActiveDocument As AcadDocument
    End Interface

    Public Class AcadDocument
        Private ReadOnly variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetVariable(Name As String, Value As Object)
            variables(Name) = Value
        End Sub

        Public Function GetVariable(Name As String) As Object
            Dim value As Object = Nothing
            variables.TryGetValue(Name, value)
            Return value
        End Function
    End Class

    Public Class AcadApplication
        Implements IAcadApplication

        ' The instance that GetObject hands back; Nothing while no host runs.
        Public Shared Property Running As AcadApplication

        Private ReadOnly document As New AcadDocument

        Public ReadOnly Property Application As IAcadApplication Implements IAcadApplication.Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Caption As String Implements IAcadApplication.Caption
            Get
                Return "BricsCAD-[Drawing1.dwg]"
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As AcadDocument Implements IAcadApplication.ActiveDocument
            Get
                Return document
            End Get
        End Property
    End Class
End Namespace

Namespace Teigha.Runtime
    ' Marks a plug-in method that the host runs when its name is typed at the command line.
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub

        Public ReadOnly Property GlobalName As String
    End Class
End Namespace
