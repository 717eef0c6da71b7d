' Finds the point in a list that lies closest to a search point, and outputs that point, its index
' in the list and the distance. SolveInstance checks that both inputs are present and valid. It
' then scans every list entry in order, skipping null or invalid points, and keeps the smallest
' distance seen so far.
Imports Grasshopper
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace PointComponents

  ''' <summary>
  ''' Documentation at: http://developer.rhino3d.com/guides/grasshopper/points-and-vectors/
  ''' </summary>
  Public Class Component_ClosestPoint
      Inherits GH_Component

#Region " Properties "

      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.tertiary
        End Get
      End Property

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.PointSetCP_24x24
        End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          Return New Guid("{571CA323-6E55-425a-BF9E-EE103C7BA4B9}")
        End Get
      End Property

#End Region

    Public Sub New()
      MyBase.New("最相近点", "CP", "查找一组点内最相近的点", "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "要用来搜索的点", GH_ParamAccess.item)
      pManager.AddPointParameter("云", "C", "要搜索的点云", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("最相近点", "P", "[C]中最相近[P]的点", GH_ParamAccess.item)
      pManager.AddIntegerParameter("CP索引", "i", "最相近点的索引", GH_ParamAccess.item)
      pManager.AddNumberParameter("距离", "D", "[P]和[C](i)间的距离", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim pt As Point3d = Point3d.Unset
        Dim ghs As New List(Of GH_Point)
        If Not DA.GetData(0, pt) Then Return
        If Not DA.GetDataList(1, ghs) Then Return

        If Not pt.IsValid Then Return
        If ghs.Count = 0 Then Return

        ' An id of -1 means no usable point has been found yet. Starting d at Double.MaxValue lets
        ' the first valid point always replace it.
        Dim id As Integer = -1 : Dim d As Double = Double.MaxValue
        For i As Integer = 0 To ghs.Count - 1
            If ghs(i) Is Nothing Then Continue For
            If Not ghs(i).IsValid Then Continue For
            Dim d2 As Double = pt.DistanceTo(ghs(i).Value)
            ' The strict less-than keeps the earliest index when distances tie. For example, if
            ' items 2 and 5 both lie 3.0 away, index 2 is reported. The index counts skipped
            ' entries too, so it always refers to a position in the original list.
            If d2 < d Then d = d2 : id = i
        Next
        ' id is still -1 only when every entry was null or invalid. In that case all three outputs
        ' are set to Nothing explicitly.
        If id < 0 Then
            DA.SetData(0, Nothing) : DA.SetData(1, Nothing) : DA.SetData(2, Nothing)
        Else
            DA.SetData(0, ghs(id)) : DA.SetData(1, id) : DA.SetData(2, d)
        End If
    End Sub

  End Class

End Namespace
