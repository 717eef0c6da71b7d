Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace SetComponents
  ''' <summary>
  ''' Represents the Set Intersection component for the Rhino grasshopper plug-in.
  ''' </summary>
  Public Class Component_SetIntersection_OBSOLETE
    Inherits GH_Component

    ''' <summary>
    ''' Initialize a new instance of the <see cref="Component_SetIntersection_OBSOLETE"/> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("集合交集", "Intersection", "创建两个集合的交集(多个集合中都存在的唯一对象的集合)。", "集合", "集合")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Hidden from the toolbar. Documents that contain this ID still resolve to this class.
        Return GH_Exposure.hidden
      End Get
    End Property

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{8A55F680-CF53-4634-A486-B828DE92B71D}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SetIntersection_24x24
      End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("集合A", "A", "First set for Intersection", GH_ParamAccess.list)
      pManager.AddGenericParameter("集合B", "B", "Second set for Intersection", GH_ParamAccess.list)
    End Sub
    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("交集", "U", "The Set Union of A and B", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim SetA As New List(Of Types.IGH_QuickCast)
      Dim SetB As New List(Of Types.IGH_QuickCast)

      ' If either input yields no data, nothing is written to the output.
      If DA.GetDataList(0, SetA) AndAlso DA.GetDataList(1, SetB) Then
        Dim Uni As New IGH_QuickCastTable
        Dim Res As New List(Of Types.IGH_QuickCast)(Math.Min(SetA.Count, SetB.Count))

        ' Nulls in A are dropped, and each value is recorded once.
        For item = 0 To SetA.Count - 1 ' First the creation of a dictonary from A
          If SetA(item) Is Nothing OrElse Uni.IsDefined(SetA(item)) Then Continue For
          Uni.AddItem(SetA(item))
        Next

        For item = 0 To SetB.Count - 1 ' Second add each element of B to the result list that is found in Uni
          If SetB(item) Is Nothing Then Continue For
          ' The result follows B's order and count. An item that repeats in B appears as often as
          ' it does there.
          If Uni.IsDefined(SetB(item)) Then Res.Add(SetB(item))
        Next

        DA.SetDataList(0, Res)
      End If
    End Sub

  End Class

  ''' <summary>
  ''' Intersection of any number of inputs. Users can add or remove inputs, and every input is read
  ''' as a list.
  ''' </summary>
  Public Class Component_SetIntersection
    Inherits GH_Component
    Implements IGH_VariableParameterComponent

    ''' <summary>
    ''' Initialize a new instance of the <see cref="Component_SetIntersection"/> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("集合交集", "Intersection", "创建两个集合的交集(多个集合中都存在的唯一对象的集合)。", "集合", "集合")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary Or GH_Exposure.obscure
      End Get
    End Property

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{82F19C48-9E73-43a4-AE6C-3A8368099B08}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SetIntersection_24x24
      End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("集合A", "A", "集合交集的数据。", GH_ParamAccess.list)
      pManager.AddGenericParameter("集合B", "B", "集合交集的数据。", GH_ParamAccess.list)
    End Sub
    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("交集", "U", "全部输入集合的交集", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' SetA holds the running intersection. It is seeded from the first input that yields data,
      ' with nulls dropped and each value kept once.
      Dim SetA As New IGH_QuickCastTable
      Dim Param As Integer

      For Param = 0 To Params.Input.Count - 1
        Dim C As New List(Of Types.IGH_QuickCast)
        If DA.GetDataList(Of Types.IGH_QuickCast)(Param, C) Then
          For Each item As Types.IGH_QuickCast In C
            If item Is Nothing OrElse SetA.IsDefined(item) Then Continue For
            SetA.AddItem(item)
          Next
          ' Param keeps the index of the seeding input, so the narrowing loop below starts after
          ' it.
          Exit For
        End If
      Next

      ' If no input yielded data, Param ends at Params.Input.Count, this loop does not run, and
      ' the output is the empty table.
      For Param2 As Integer = Param + 1 To Params.Input.Count - 1
        Dim C2 As New List(Of Types.IGH_QuickCast)
        If DA.GetDataList(Of Types.IGH_QuickCast)(Param2, C2) Then
          ' An empty later input is skipped rather than emptying the result. For example,
          ' A={1,2,3}, B={2,3,4} and an empty C give {2,3}.
          If C2 Is Nothing OrElse C2.Count = 0 Then Continue For
          Dim SetB As New IGH_QuickCastTable
          For Each item As Types.IGH_QuickCast In C2
            ' Keeps only values already in the running intersection, each once, so the result
            ' shrinks or stays the same with every input.
            If item Is Nothing OrElse Not SetA.IsDefined(item) OrElse SetB.IsDefined(item) Then Continue For
            SetB.AddItem(item)
          Next
          ' Swapping in the new table drops every value missing from this input in one step.
          SetA = SetB
        End If
      Next

      DA.SetDataList(0, SetA.Items)
    End Sub

#Region "Variable Parameters"
    Public Function CanInsertParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
      Return side = GH_ParameterSide.Input
    End Function

    Public Function CanRemoveParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
      If side = GH_ParameterSide.Output Then Return False
      ' At least one input must remain after a removal.
      If Params.Input.Count < 2 Then Return False
      Return True
    End Function

    Public Function CreateParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
      Dim NickNames As New List(Of String)
      For Each Param As IGH_Param In Params.Input
        NickNames.Add(Param.NickName)
      Next
      Dim p As New Grasshopper.Kernel.Parameters.Param_GenericObject
      ' Picks a letter not already used as an input nickname, so each new input gets its own short
      ' name.
      p.NickName = GH_ComponentParamServer.InventUniqueNickname("ABCDEFGHIJKLMNOPQRSTUVWXYZ", NickNames)
      p.Name = String.Format("集合{0}", p.NickName)
      p.Description = "集合交集的数据。"
      p.Access = GH_ParamAccess.list
      Return p
    End Function

    Public Function DestroyParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
      Return True
    End Function

    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
      For Each Param As IGH_Param In Params.Input
        ' Inputs are forced back to list access and made optional, so an unconnected input does
        ' not stop the solve.
        Param.Access = GH_ParamAccess.list
        Param.Optional = True
      Next
    End Sub
#End Region

  End Class

End Namespace
