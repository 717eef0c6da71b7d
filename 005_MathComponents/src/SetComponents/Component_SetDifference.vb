Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace SetComponents
  Public Class Component_SetDifference
    Inherits GH_Component

    ''' <summary>
    ''' Initialize a new instance of the <see cref="Component_SetDifference"/> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("集合差集", "Difference", "创建两个集合的差集(A中存在但B中不存在的对象的集合)。", "集合", "集合")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{E3B1A10C-4D49-4140-B8E6-0B5732A26C31}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SetDifference_24x24
      End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("集合A", "A", "要被从中减去的集合。", GH_ParamAccess.list)
      pManager.AddGenericParameter("集合B", "B", "用于减去的集合。", GH_ParamAccess.list)
    End Sub
    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("差集", "U", "A减去B的集合差集", GH_ParamAccess.list)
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

        ' First create the dictonary from B
        For item As Integer = 0 To SetB.Count - 1
          If SetB(item) Is Nothing OrElse Uni.IsDefined(SetB(item)) Then Continue For
          Uni.AddItem(SetB(item))
        Next
        ' Second we add the items of A to the result list when they were not defined by B
        For item As Integer = 0 To SetA.Count - 1
          ' Nulls are dropped, and A's order and repeats are kept. For example, A={1,2,2,3} and
          ' B={2} give {1,3}.
          If SetA(item) Is Nothing OrElse Uni.IsDefined(SetA(item)) Then Continue For
          Res.Add(SetA(item))
        Next

        DA.SetDataList(0, Res)
      End If
    End Sub

  End Class
End Namespace
