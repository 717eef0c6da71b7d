' Merges any number of input lists into one list of unique items, keeping each item where it first
' appears in input order. SolveInstance walks the inputs in their current order and shares one
' lookup table across all of them, so an item already seen in an earlier input is dropped from
' later ones. The variable-parameter members let users add or remove inputs. CreateParameter gives
' each new input an unused letter as its nickname. VariableParameterMaintenance keeps every input
' a list and optional, matching how SolveInstance reads each input as a list.
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace SetComponents
  Public Class Component_SetUnion
    Inherits GH_Component
    Implements IGH_VariableParameterComponent

    Public Sub New()
      MyBase.New("集合并集", "SUnion", "创建两个集合的并集(多个集合中存在的唯一对象的集合)。", "集合", "集合")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{8EED5D78-7810-4ba1-968E-8A1F1DB98E39}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SetUnion_24x24
      End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("集合A", "A", "集合并集的数据。", GH_ParamAccess.list)
      pManager.AddGenericParameter("集合B", "B", "集合并集的数据。", GH_ParamAccess.list)
    End Sub
    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("并集", "U", "A和B的并集。", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Uni is the membership table shared by all inputs, and Res holds the output in first-seen
      ' order. For example, A = {1,2,2} and B = {2,3} give {1,2,3}.
      Dim Uni As New IGH_QuickCastTable
      Dim Res As New List(Of Types.IGH_QuickCast)

      For Param As Integer = 0 To Params.Input.Count - 1
        Dim C As New List(Of Types.IGH_QuickCast)
        ' An input that yields no data is skipped instead of ending the solve, so an unconnected
        ' optional input does not block the union of the others.
        If DA.GetDataList(Of Types.IGH_QuickCast)(Param, C) Then
          For Each item As Types.IGH_QuickCast In C
            ' Null entries are dropped, and checking IsDefined before AddItem keeps both the table
            ' and Res free of duplicates.
            If item Is Nothing OrElse Uni.IsDefined(item) Then Continue For
            Uni.AddItem(item)
            Res.Add(item)
          Next
        End If
      Next
      DA.SetDataList(0, Res)
    End Sub


#Region "Variable Parameters"
    Public Function CanInsertParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
      ' Inputs may be inserted at any index, but the single output is fixed.
      Return side = GH_ParameterSide.Input
    End Function

    Public Function CanRemoveParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
      If side = GH_ParameterSide.Output Then Return False
      ' Removal is refused when fewer than two inputs exist, so at least one input always remains.
      If Params.Input.Count < 2 Then Return False
      Return True
    End Function

    Public Function CreateParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
      Dim NickNames As New List(Of String)
      For Each Param As IGH_Param In Params.Input
        NickNames.Add(Param.NickName)
      Next
      Dim P As New Parameters.Param_GenericObject
      ' The nickname is drawn from the alphabet so that it differs from every input nickname
      ' collected above, and the display name is then built from it.
      P.NickName = GH_ComponentParamServer.InventUniqueNickname("ABCDEFGHIJKLMNOPQRSTUVWXYZ", NickNames)
      P.Name = String.Format("集合{0}", P.NickName)
      P.Description = "集合并集的数据。"
      P.Access = GH_ParamAccess.list
      Return P
    End Function

    Public Function DestroyParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
      Return True
    End Function

    ''' <summary>
    ''' This is reapplied to all inputs, including A and B registered above, so each one is read as
    ''' a list and may be left empty.
    ''' </summary>
    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
      For Each Param As IGH_Param In Params.Input
        Param.Access = GH_ParamAccess.list
        Param.Optional = True
      Next
    End Sub
#End Region

  End Class
End Namespace
