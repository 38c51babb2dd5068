Imports Cyvinex.BaseSetting
Imports Leadtools
Imports Leadtools.Drawing
Imports Leadtools.ImageProcessing.Effects
Imports Microsoft.Win32
Imports System.IO

  
Public Class Diag
	Implements IDisposable

  ''' <summary>
  ''' Shares its name with Mi, which every method uses, because Visual Basic names are not case
  ''' sensitive; the constructor disposes this first instance and puts a new one in its place.
  ''' </summary>
  Public Property MI As New BateiImage(False)	
  ''' <summary>
  ''' Compared with the displayed number tNo in MakeImage, so with Hanten set it must use the
  ''' swapped numbering.
  ''' </summary>
  Public Property NowsNo As Integer
  Public Property SelectedColor As String = "#606060"

  Private disposedValue As Boolean 
  ''' <summary>
  ''' When called with disposing False, only the flag is set and Mi is left alone.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        Mi.Dispose()
      End If
    End If
    Me.disposedValue = True
  End Sub
  
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
  
  ''' <summary>
  ''' Reads the resource named "k" followed by the number, such as "k15", and converts that bitmap
  ''' before the Using block disposes it.
  ''' </summary>
  Public Function GetHaImage(ByVal sNo As Integer) As RasterImage
    Using bmp As Bitmap = CType(My.Resources.ResourceManager.GetObject("k" & sNo.ToString), Bitmap)
      Return RasterImageConverter.ConvertFromImage(bmp, ConvertFromImageOptions.None)
    End Using
  End Function

  Function Save(ByVal FileName As String) As Boolean
    Return Mi.SaveBatei(FileName)
  End Function

  ''' <summary>
  ''' Tests numbers 11 to 18, 21 to 28 and so on up to 48 in that order and returns the first whose
  ''' ranges from L to L+W and from T to T+H, ends included, hold the point; returns 0 when none do.
  ''' </summary>
  Function GetPosition(ByVal x As Integer, ByVal y As Integer) As Integer
    For i As Integer = 1 To 4
      For j As Integer = 1 To 8
        Dim ii = i * 10 + j
        If Mi.L(ii) <= x And Mi.L(ii) + Mi.W(ii) >= x And _
        Mi.T(ii) <= y And Mi.T(ii) + Mi.H(ii) >= y Then
          Return ii
        End If
      Next
    Next
    Return 0
  End Function

  Public Function GetImage() As RasterImage
    Return Mi.RIBatei
  End Function

  Public Function MakeImage(ByVal gr As GlobalRegistry,
                            ByVal BS As BaseSettingInfo,
                            ByVal dd As DiagItem,
                            Optional ByVal Hanten As Boolean = False) As Boolean

    Try
      ' Indexed by sNo, so entries 0 to 50 exist; a larger sNo throws, and the Catch turns that
      ' into False.
      Dim aMax As Integer() = New Integer(50) {}

      For Each dList As DiagSubItem In dd.Data
        If dList.Value > aMax(dList.sNo) Then
          aMax(dList.sNo) = dList.Value
        End If
      Next

      Mi.BackColor = System.Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PlaqueBackground)

      Dim tNo As Integer

      For si As Integer = 1 To 4
        For gi As Integer = 1 To 8
          Dim sNo = si * 10 + gi
          ' Rows 1 and 2 trade places, as do rows 3 and 4, so sNo 13 writes to tNo 23 and sNo 35
          ' writes to tNo 45.
          If Hanten Then
            Select Case si
              Case 1
                tNo = 20 + gi
              Case 2
                tNo = 10 + gi
              Case 3
                tNo = 40 + gi
              Case 4
                tNo = 30 + gi
            End Select
            Mi.HantenFlg = True
          Else
            tNo = si * 10 + gi
          End If

          ' Values other than 1, 2 and 3 leave Shikan and Koku as an earlier call set them.
          Select Case dd.Kensashi(sNo)
            Case 1
              Mi.Shikan(tNo) = 0
              Mi.Koku(tNo) = 1
            Case 2
              Mi.Shikan(tNo) = 0
              Mi.Koku(tNo) = 2
            Case 3
              Mi.Shikan(tNo) = 9
          End Select
          Mi.ShikanColor(tNo) = Nothing
          ' Tested from the highest threshold down, so with Diag2Value 4 and Diag3Value 6 a
          ' maximum of 5 gets Diag2Color; below Diag1Value the colour stays Nothing.
          If aMax(sNo) >= BS.Diag3Value Then
            Mi.ShikanColor(tNo) = System.Drawing.ColorTranslator.FromHtml(BS.Diag3Color)
          ElseIf aMax(sNo) >= BS.Diag2Value Then
            Mi.ShikanColor(tNo) = System.Drawing.ColorTranslator.FromHtml(BS.Diag2Color)
          ElseIf aMax(sNo) >= BS.Diag1Value Then
            Mi.ShikanColor(tNo) = System.Drawing.ColorTranslator.FromHtml(BS.Diag1Color)
          End If
          ' Applied last, so the selected position overrides any threshold colour.
          If tNo = NowsNo Then
            Mi.ShikanColor(tNo) = System.Drawing.ColorTranslator.FromHtml(SelectedColor)
          End If

        Next
      Next

      Mi.DiagData = dd.Data
      ' WriteLR and SetDiagValue run only after the images are made without failure.
      If Mi.MakeBateiImages(False) Then
        Mi.WriteLR()
        Mi.SetDiagValue(Hanten)
        Return True
      Else
        Return False
      End If
    Catch ex As Exception
    End Try

    Return False

  End Function

  Sub New()
    Dim iDir As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cyvinex\DE")
      If regKey IsNot Nothing Then
        ' An empty or missing InstallDir value falls through to the assembly folder below.
        iDir = regKey.GetValue("InstallDir", "")
        regKey.Close()
      End If
    End Using

    If iDir = "" Then
      iDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    End If
    RasterSupport.SetLicense(Path.Combine(iDir, "lead.lic"),
                            "YOUR_LEADTOOLS_DEVELOPER_KEY")
    ' Runs after the license is set, so the property's initial instance is swapped for one created
    ' after licensing.
    If Mi IsNot Nothing Then Mi.Dispose()
    Mi = New BateiImage(False)
  End Sub

End Class
