' Builds a flat grid of square cells in a base plane from one cell size shared by both axes and a
' cell count per axis. SolveInstance checks the plane and counts, then visits corner columns i =
' 0..Nx and rows j = 0..Ny; every corner adds a point, and every corner not on the last column or
' row also starts a cell extending +x and +y. Points and cells are grouped per column under the
' same path scheme, so branch i of both trees refers to the same column.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace GridComponents
Public Class Component_SquareGrid
    Inherits GH_Component

    Implements IGH_InitCodeAware
    ''' <summary>
    ''' Init code given when the component is placed goes to both count inputs (indices 2 and 3),
    ''' not to the size.
    ''' </summary>
    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        AssignInitCodeToInputParameter(2, code)
        AssignInitCodeToInputParameter(3, code)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    ''' <summary>
    ''' This identifier ties saved documents to this class and must stay fixed.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New Guid("{717A1E25-A075-4530-BC80-D43ECC2500D9}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.SquareGrid_24x24
        End Get
    End Property

    Public Sub New()
        MyBase.New("正方形", "SqGrid", "2D方形单元栅格", "向量", "栅格")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("平面", "P", "栅格的基准面", GH_ParamAccess.item, Plane.WorldXY)
        pManager.AddNumberParameter("尺寸", "S", "栅格单元的尺寸", GH_ParamAccess.item, 1.0)
        pManager.AddIntegerParameter("尺度X", "Ex", "基准面x向上的栅格单元数", GH_ParamAccess.item, 5)
        pManager.AddIntegerParameter("尺度Y", "Ey", "基准面y向上的栅格单元数", GH_ParamAccess.item, 5)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddRectangleParameter("单元", "C", "栅格单元的轮廓线", GH_ParamAccess.tree)
        pManager.AddPointParameter("点", "P", "栅格角处的点", GH_ParamAccess.tree)
        pManager.HideParameter(1)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
        Dim Pln As Plane = Plane.Unset
        Dim [step] As Double
        Dim Nx As Integer
        Dim Ny As Integer

        If Not DA.GetData(0, Pln) Then Exit Sub
        If Not DA.GetData(1, [step]) Then Exit Sub
        If Not DA.GetData(2, Nx) Then Exit Sub
        If Not DA.GetData(3, Ny) Then Exit Sub

        If Not Pln.IsValid Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的栅格平面")
            Exit Sub
        End If

        ' The size is not checked; only the counts are.
        If Nx < 1 OrElse Ny < 1 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "栅格尺度不能小于。")
            Exit Sub
        End If

        Dim TreeRect As GH_Structure(Of GH_Rectangle)
        Dim TreePoint As GH_Structure(Of GH_Point)

        TreeRect = New GH_Structure(Of GH_Rectangle)
        TreePoint = New GH_Structure(Of GH_Point)

        Dim Path As GH_Path
        ' The plane input's target path and item index keep each iteration's grid in its own
        ' subtree, e.g. {0;0;i} for the first plane on {0}.
        Path = New GH_Path(DA.ParameterTargetPath(0))
        Path = Path.AppendElement(DA.ParameterTargetIndex(0))

        Dim cnt As Integer = -1
        ' There is one more column of corners than of cells, hence Nx + 1 passes; cnt always
        ' equals i.
        For i As Integer = 0 To Nx
            cnt = cnt + 1

            ' The same step drives both axes, which is what makes every cell square in plane
            ' units.
            Dim x0 As Double = i * [step]
            Dim x1 As Double = x0 + [step]

            Dim RecList As List(Of GH_Rectangle)
            Dim PtList As List(Of GH_Point)

            RecList = New List(Of GH_Rectangle)
            PtList = New List(Of GH_Point)

            For j As Integer = 0 To Ny
                Dim y0 As Double = j * [step]
                Dim y1 As Double = y0 + [step]

                ' Example: Nx = 2, Ny = 2 gives 3 point branches of 3 points each and 2 rectangle
                ' branches of 2 cells each.
                If i < Nx AndAlso j < Ny Then
                    Dim Rec As Rectangle3d
                    Rec = New Rectangle3d(Pln, New Interval(x0, x1), New Interval(y0, y1))
                    RecList.Add(New GH_Rectangle(Rec))
                End If

                ' PointAt maps plane coordinates to world space as origin + x0·XAxis + y0·YAxis.
                PtList.Add(New GH_Point(Pln.PointAt(x0, y0)))
            Next

            TreePoint.AppendRange(PtList, Path.AppendElement(cnt))

            ' The last column has corners but no cells, so the rectangle tree ends up with Nx
            ' branches against Nx + 1 point branches.
            If i < Nx Then
                TreeRect.AppendRange(RecList, Path.AppendElement(cnt))
            End If
        Next

        DA.SetDataTree(0, TreeRect)
        DA.SetDataTree(1, TreePoint)
    End Sub
End Class
End Namespace
