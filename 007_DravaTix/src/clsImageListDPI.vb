''' <summary>
''' Rescales a form's image lists for the screen DPI by refilling them from GlobalImageList. The
''' constructor sets width and height ratios from the current DPI over 96. ReplaceImageListIcons
''' takes every ImageList component except GlobalImageList, records its image keys and fetches the
''' same-key images from GlobalImageList. It then clears the list, multiplies ImageSize by the
''' ratios and re-adds the images under the same keys. ScanControls then reapplies button image
''' indexes. util_AddImageToImageList separately loads one bitmap from a tokenized path.
''' </summary>
Public Class clsImageListDPI
  Public GlobalImageList As System.Windows.Forms.ImageList
  Private ReplaceImageListIcons_HRatio As Double = 2
  Private ReplaceImageListIcons_VRatio As Double = 2

  Public Sub ReplaceImageListIcons(ByVal components As ComponentModel.IContainer, ByVal SrcControl As Windows.Forms.Control)

    'replace all imagelist images with the current global ones
    For Each obj In components.Components

      ' GlobalImageList is skipped because it is the source of the replacement images.
      If TypeOf obj Is Windows.Forms.ImageList And Not obj Is GlobalImageList Then
        Dim wList As ImageList = obj
        UpdateImageList(obj)
      End If

    Next

    ScanControls(SrcControl)

  End Sub

  Private Sub UpdateImageList(ByVal wList As Windows.Forms.ImageList)

    'set the size to match the global
    'replace all the bitmaps with global images, in the right order

    'get current image names
    Dim oStrings As System.Collections.Specialized.StringCollection
    ' The keys are read before Clear so each image can be restored under its old name.
    oStrings = wList.Images.Keys

    Dim i, j As Integer
    Dim wList1 As New List(Of Image)

    'create new list of images
    For i = 0 To oStrings.Count - 1

      ' A key missing from GlobalImageList takes its first image, so GlobalImageList must hold at
      ' least one image or Item(0) throws.
      j = GlobalImageList.Images.IndexOfKey(oStrings.Item(i))
      If j >= 0 Then
        wList1.Add(GlobalImageList.Images.Item(j))
      Else
        wList1.Add(GlobalImageList.Images.Item(0))
      End If

    Next

    'clear images from list
    wList.Images.Clear()

    'set correct image size
    wList.ImageSize = New Size(wList.ImageSize.Width * Me.ReplaceImageListIcons_HRatio, wList.ImageSize.Height * Me.ReplaceImageListIcons_VRatio)

    ' ImageSize has already been scaled, so 16x16 at 144 DPI becomes 24x24. Each further call
    ' multiplies the size again.
    For j = 0 To oStrings.Count - 1
      wList.Images.Add(oStrings.Item(j), wList1(j))
    Next

  End Sub

  Private Sub ScanControls(ByVal srcCtrl As Windows.Forms.Control)

    For Each c As Windows.Forms.Control In srcCtrl.Controls

      ' Containers are descended but not checked themselves, so only buttons with no child
      ' controls are handled.
      If c.Controls.Count > 0 Then
        ScanControls(c)
      Else
        If TypeOf c Is Windows.Forms.Button Then
          Dim b As Windows.Forms.Button = c
          If b.ImageIndex >= 0 Then
            ' Assigning the same index again reapplies it against the refilled, resized list.
            b.ImageIndex = b.ImageIndex
          End If
        End If
      End If

    Next

  End Sub


  Public Sub New()
    ' 96 DPI is the baseline, so 120 DPI gives a ratio of 1.25.
    ReplaceImageListIcons_HRatio = BriteRel.DPI.GetDpiX() / 96
    ReplaceImageListIcons_VRatio = BriteRel.DPI.GetDpiY() / 96
  End Sub

  ''' <summary>
  ''' Tokens are replaced case-insensitively, and a path that does not exist is skipped without
  ''' error. The list's ImageSize is set to the bitmap's size, and the image is keyed by its file
  ''' name.
  ''' </summary>
  Public Shared Sub util_AddImageToImageList(ByVal ImgControl As System.Windows.Forms.ImageList, ByVal RelativePath As String)

    'convert  relative path to absolute path
    Dim sPath As String = RelativePath
    sPath = Replace(sPath, "{AppEXE}", My.Application.Info.DirectoryPath, , , CompareMethod.Text)
    sPath = Replace(sPath, "{MyDocuments}", System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), , , CompareMethod.Text)
    sPath = Replace(sPath, "{ApplicationData}", System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), , , CompareMethod.Text)
    sPath = Replace(sPath, "{CommonApplicationData}", System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), , , CompareMethod.Text)
    sPath = Replace(sPath, "{LocalApplicationData}", System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), , , CompareMethod.Text)

    Dim sAbsPath As String = sPath
    If Not System.IO.File.Exists(sAbsPath) Then
    Else
      Dim img1 As Bitmap = New System.Drawing.Bitmap(sAbsPath)
      If ImgControl.ImageSize.Equals(img1.Size) = False Then
        ImgControl.ImageSize = img1.Size
      End If
      ImgControl.Images.Add(System.IO.Path.GetFileName(sAbsPath), img1)
    End If

    ' The check runs after the image has been added, so an existing path with no token is still
    ' added before the exception.
    If (RelativePath = sPath) Then
      Throw New Exception("Absolute path passed: " & RelativePath)
    End If

  End Sub

End Class
