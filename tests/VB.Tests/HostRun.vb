Imports System.IO
Imports Grasshopper.Kernel
Imports Host

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A host session whose printed output the tests can read, with helpers to read output trees.</summary>
Public Class HostRun
    ''' <summary>
    ''' Everything the host session prints goes to this writer, so a test can read the session's
    ''' output back as text.
    ''' </summary>
    Public ReadOnly Log As New StringWriter()
    Public ReadOnly Host As HostSession

    Public Sub New()
        Host = New HostSession(Log)
    End Sub

    ''' <summary>
    ''' Runs each line as a host command in order and returns this run, so calls chain as in
    ''' r.Do(...).Out(...).
    ''' </summary>
    Public Function [Do](ParamArray lines As String()) As HostRun
        For Each line In lines
            Host.Execute(line)
        Next
        Return Me
    End Function

    Default Public ReadOnly Property Item(id As String) As IGH_Component
        Get
            Return DirectCast(Host.Objects(id), IGH_Component)
        End Get
    End Property

    ''' <summary>
    ''' Flattens one output of the component into strings, keeping null items as Nothing so that
    ''' gaps show up in assertions.
    ''' </summary>
    Public Function Out(id As String, output As Integer) As String()
        Return Item(id).Params.Output(output).VolatileData.AllData(False).Select(Function(g) If(g Is Nothing, Nothing, g.ToString())).ToArray()
    End Function

    Public Function Messages(id As String, level As GH_RuntimeMessageLevel) As String()
        Return Item(id).RuntimeMessages(level).ToArray()
    End Function
End Class
