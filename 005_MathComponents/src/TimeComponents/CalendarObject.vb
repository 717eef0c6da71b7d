' Provides a Grasshopper parameter that holds one calendar date and outputs it as a single GH_Time
' value. The date starts as the current day and can be set from an init-code string or through
' LocalDate. It is saved and restored with the document under the key LocalDate. Every route that
' stores the date passes it through GH_Convert.CreatePureDate.
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace TimeComponents
  Public Class CalendarObject
    Inherits GH_Param(Of GH_Time)

    Implements IGH_InitCodeAware

    Public Sub New()
      MyBase.New(New GH_InstanceDescription("日历", "", "代表一个日历", "参数", "输入"))
    End Sub

    ''' <summary>
    ''' Defaults to the date at construction time, so a new parameter shows today.
    ''' </summary>
    Private m_date As Date = GH_Convert.CreatePureDate(DateTime.Now)

    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
      Dim date_a As DateTime = Nothing

      ' A string that fails to parse, or throws while parsing, leaves the stored date unchanged.
      Try
        If GH_Convert.StringToDate(code, date_a) Then
          m_date = GH_Convert.CreatePureDate(date_a)
        End If
      Catch ex As Exception
      End Try
    End Sub

    Public Overrides Sub CreateAttributes()
      m_attributes = New CalendarObjectAttributes(Me)
    End Sub

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
      Get
        Return My.Resources.Calendar_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{AB898D46-B8B3-4ED5-B28F-4F8047920262}")
      End Get
    End Property

    Public Property LocalDate As Date
      Get
        Return m_date
      End Get
      Set(value As Date)
        m_date = GH_Convert.CreatePureDate(value)
      End Set
    End Property

    Protected Overrides Sub CollectVolatileData_Custom()
      ' Clearing first means the output is exactly one item, on path {0}, however often this runs.
      m_data.Clear()

      m_data.Append(New GH_Time(Me.LocalDate), New Grasshopper.Kernel.Data.GH_Path(0))
    End Sub

    ''' <summary>
    ''' Returns False without calling the base, so none of the base class's menu items are added.
    ''' </summary>
    Public Overrides Function AppendMenuItems(menu As ToolStripDropDown) As Boolean
      Return False
    End Function

    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetDate("LocalDate", m_date)
      Return MyBase.Write(writer)
    End Function

    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' Assigned through the property so a loaded value is normalised the same way as any other.
      LocalDate = reader.GetDate("LocalDate")
      Return MyBase.Read(reader)
    End Function
  End Class
End Namespace
