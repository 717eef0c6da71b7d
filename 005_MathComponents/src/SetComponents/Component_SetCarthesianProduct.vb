Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace SetComponents
  ''' <summary>
  ''' Represents the Carthesian Product component for the Rhino grasshopper plug-in.
  ''' </summary>
  Public Class Component_SetCarthesianProduct
    Inherits GH_Component

    ''' <summary>
    ''' Initialize a new instance of the <see cref="Component_SetCarthesianProduct"/> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("直积", "CProd", "为两组相同基数的集合创建笛卡儿积。", "集合", "集合")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{DEFFAF1E-270A-4c15-A693-9216B68AFD4A}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.CarthesianProduct_24x24
      End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("集合A", "A", "直积的第一个集合。", GH_ParamAccess.list)
      pManager.AddGenericParameter("集合B", "B", "直积的第二个集合。", GH_ParamAccess.list)
    End Sub
    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      ' The output is a tree with one branch per index pair.
      pManager.AddGenericParameter("乘积", "P", "A和B的直积。", GH_ParamAccess.tree)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim SetA As New List(Of Types.IGH_Goo)
      Dim SetB As New List(Of Types.IGH_Goo)

      If DA.GetDataList(0, SetA) AndAlso DA.GetDataList(1, SetB) Then
        ' Items are paired by index, so both lists must be the same length. On a mismatch, an
        ' error is reported and nothing is output.
        If SetA.Count <> SetB.Count Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "A和B必须具有相同的基数")
          Return
        End If
        Dim Res As New Data.GH_Structure(Of Types.IGH_Goo)
        ' Branches are placed under the target path of input A, so each solve's output stays
        ' separate.
        Dim pre As Data.GH_Path = DA.ParameterTargetPath(0)
        For item As Integer = 0 To SetA.Count - 1
          ' For example, target path {0;1} and index 2 give branch {0;1;2}, holding A(2) followed
          ' by B(2).
          Dim path As Data.GH_Path = pre.AppendElement(item)
          Dim data As New List(Of Types.IGH_Goo)(2)
          data.Add(SetA(item))
          data.Add(SetB(item))
          Res.AppendRange(data, path)
        Next
        DA.SetDataTree(0, Res)
      End If
    End Sub

  End Class
End Namespace
