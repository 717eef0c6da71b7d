Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace SetComponents
  ''' <summary>
  ''' Represents the Is Subset component for the Rhino grasshopper plug-in.
  ''' </summary>
  Public Class Component_IsSubset
    Inherits GH_Component

    ''' <summary>
    ''' Initialize a new instance of the <see cref="Component_IsSubset"/> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("子集", "子集", "测试两个集合的包容性。", "集合", "集合")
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
        Return New Guid("{4CFC0BB0-0745-4772-A520-39F9BF3D99BC}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SubSet_24x24
      End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("集合A", "A", "超级集合。", GH_ParamAccess.list)
      pManager.AddGenericParameter("集合B", "B", "子集合。", GH_ParamAccess.list)
    End Sub
    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddBooleanParameter("结果", "R", "True为B中的全部项都出现在A中。", GH_ParamAccess.item)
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

        For item As Integer = 0 To SetA.Count - 1 ' First the creation of a dictonary from A
          If SetA(item) Is Nothing OrElse Uni.IsDefined(SetA(item)) Then Continue For
          Uni.AddItem(SetA(item))
        Next

        For item As Integer = 0 To SetB.Count - 1 ' Second check if all items of B are inside of A
          ' The first item of B missing from A ends the test with False. Nulls in B are ignored.
          If SetB(item) Is Nothing OrElse Uni.IsDefined(SetB(item)) Then Continue For
          DA.SetData(0, False)
          Return
        Next

        ' Reached when every non-null item of B is found in A. An empty B therefore gives True.
        DA.SetData(0, True)
      End If
    End Sub

  End Class
End Namespace
