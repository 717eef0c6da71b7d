Imports Grasshopper
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace PointComponents

  ''' <summary>
  ''' Documentation at: http://developer.rhino3d.com/guides/grasshopper/points-and-vectors/
  ''' </summary>
  Public Class Component_Distance
      Inherits GH_Component

#Region " Properties "

      ''' <summary>
      ''' Secondary exposure places the component in the second group of its panel, below the
      ''' primary ones.
      ''' </summary>
      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.secondary
        End Get
      End Property

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.Distance_24x24
        End Get
      End Property

      ''' <summary>
      ''' Saved definitions find this component by this fixed identifier, so changing it breaks
      ''' files that already use it.
      ''' </summary>
      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          Return New Guid("{93B8E93D-F932-402c-B435-84BE04D87666}")
        End Get
      End Property

#End Region

    Public Sub New()
      ' Arguments are display name, nickname, description, tab and panel; the tab and panel match
      ' the oriented-point component, so both appear together.
      MyBase.New("距离", "Dist", "计算两点坐标之间的欧几里得距离。", "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      ' Item access means SolveInstance runs once per point pair, with Grasshopper matching the
      ' two input streams.
      pManager.AddPointParameter("点A", "A", "第一个点", GH_ParamAccess.item)
      pManager.AddPointParameter("点B", "B", "第二个点", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("距离", "D", "A和B间的距离", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)

        Dim A As Point3d = Point3d.Unset
        Dim B As Point3d = Point3d.Unset
        ' GetData returns False when an input holds no data, so the Unset defaults above are never
        ' measured.
        If Not DA.GetData(0, A) Then Return
        If Not DA.GetData(1, B) Then Return
        ' Invalid points produce no output for this iteration.
        If Not A.IsValid Then Return
        If Not B.IsValid Then Return

        ' Straight-line distance: (0,0,0) to (3,4,12) gives 13.
        DA.SetData(0, A.DistanceTo(B))

    End Sub

  End Class

End Namespace
