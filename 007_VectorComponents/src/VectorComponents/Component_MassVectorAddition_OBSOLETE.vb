' Holds two components that add a whole list of vectors into one total, with an option to make
' each vector unit length first. Both run the same steps: invalid entries are dropped, each
' remaining vector is unitized if asked, and the survivors are summed from zero. They differ only
' in outputs: the second also reports the length of the total. Both sit under hidden exposure
' flags. A change to the summing logic has to be made in both classes to keep them matching.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports GH_IO
Namespace VectorComponents
  Public Class Component_MassVectorAddition_OBSOLETE
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Mass Addition", "MassAdd", "Perform mass addition on a collection of vectors.", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("Vectors", "V", "Vectors to add", GH_ParamAccess.list)
      pManager.AddBooleanParameter("单元化", "U", "Unitize vectors prior to addition", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "Total vector", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' The list is read as GH_Vector wrappers, and each wrapper's Value is unwrapped in the loop
      ' below.
      Dim lstGH As New List(Of Types.GH_Vector)
      Dim lstV As List(Of Vector3d)
      ' Vector3d is a structure, so this starts as the zero vector and the summing loop can add
      ' straight onto it.
      Dim vecTotal As Vector3d
      Dim bUnitize As Boolean
      ' An empty list fails the Count check, so no total is written rather than a zero vector.
      If DA.GetDataList(0, lstGH) AndAlso
         DA.GetData(1, bUnitize) AndAlso
         lstGH.Count <> 0 Then
        lstV = New List(Of Vector3d)(lstGH.Count)
        For iIndex As Integer = 0 To lstGH.Count - 1
          Dim vecIn As Vector3d = lstGH(iIndex).Value
          ' Invalid vectors are skipped rather than failing the whole sum. The total only covers
          ' the valid entries.
          If vecIn.IsValid Then
            ' Unitizing first makes every vector count equally. For example, (2,0,0) and (0,3,0)
            ' sum to (2,3,0), but with U set they sum to (1,1,0).
            If bUnitize Then vecIn.Unitize()
            lstV.Add(vecIn)
          End If
        Next
        For iIndex As Integer = 0 To lstV.Count - 1
          vecTotal += lstV(iIndex)
        Next
        DA.SetData(0, vecTotal)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Several exposure flags combined, including hidden, so the component is kept off the
        ' visible toolbar.
        Return GH_Exposure.primary Or GH_Exposure.secondary Or GH_Exposure.obscure Or GH_Exposure.hidden
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorMassAddition_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{B7F1178F-4222-47fd-9766-5D06E869362B}")
      End Get
    End Property

  End Class

  Public Class Component_MassVectorAddition_OBSOLETE_AS_WELL
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Mass Addition", "MassAdd", "Perform mass addition on a collection of vectors.", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("Vectors", "V", "Vectors to add", GH_ParamAccess.list)
      pManager.AddBooleanParameter("单元化", "U", "Unitize vectors prior to addition", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "Total vector", GH_ParamAccess.item)
      pManager.AddNumberParameter("长度", "L", "Length of sum vector", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Same steps as the first class, plus the length of the total. For example, (3,0,0) and
    ''' (0,4,0) give (3,4,0) and a length of 5.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim lstGH As New List(Of Types.GH_Vector)
      Dim lstV As List(Of Vector3d)
      Dim vecTotal As Vector3d
      Dim bUnitize As Boolean
      If DA.GetDataList(0, lstGH) AndAlso
         DA.GetData(1, bUnitize) AndAlso
         lstGH.Count <> 0 Then
        lstV = New List(Of Vector3d)(lstGH.Count)
        For iIndex As Integer = 0 To lstGH.Count - 1
          Dim vecIn As Vector3d = lstGH(iIndex).Value
          If vecIn.IsValid Then
            If bUnitize Then vecIn.Unitize()
            lstV.Add(vecIn)
          End If
        Next
        For iIndex As Integer = 0 To lstV.Count - 1
          vecTotal += lstV(iIndex)
        Next
        DA.SetData(0, vecTotal)
        DA.SetData(1, vecTotal.Length)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorMassAddition_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
          Get
            Return New Guid("{63F79E72-36C0-4489-A0C2-9DED0B9CA41F}")
          End Get
    End Property

  End Class
End Namespace
