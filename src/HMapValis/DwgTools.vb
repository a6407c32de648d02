' Wraps AutoCAD editor prompts and symbol-file lookups for the Valis tools in shared functions.
' The prompt functions return Nothing or -1 when the document is unusable or the user cancels.
' They pass prompt texts through getMsgStr so each ends in ": ". File lookups cache results in
' shared fields: block names map to paths in a dictionary, and the point-block path and symbol
' folder are kept once found. The AppConstants block getters call getValisSymbolFolder for their
' own searches.
Imports TORTERIO.TORTERIOTools

Namespace HMapValis
Public Class DwgTools

  ''' <summary>
  ''' Maps an uppercased block name to the first matching file path. Only hits are stored, and the
  ''' map lasts as long as the process because it is Shared.
  ''' </summary>
  Private Shared pBlockNamesFound As New Dictionary(Of String, String)

  ''' <summary>
  ''' Asks for one corner with GetPoint and for the opposite corner through a rectangle jig, then
  ''' returns two 2D points as lower-left and upper-right. Picking (10,5) and then (2,8) yields
  ''' (2,5) and (10,8). Returns Nothing if the document, editor or database is missing, the first
  ''' prompt does not end OK, or the jig reports status 2. Z values are dropped.
  ''' </summary>
  Public Shared Function getRectangle(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                      MsgStrPnt1 As String,
                                      MsgStrPnt2 As String) _
                                      As List(Of VGeom.VGeomPoint)
    Dim returnList As List(Of VGeom.VGeomPoint) = Nothing
    Dim actOK As Boolean = (Not AcadDoc Is Nothing AndAlso Not AcadDoc.Editor Is Nothing AndAlso Not AcadDoc.Database Is Nothing)

    Dim cornerPnt1 As Autodesk.AutoCAD.Geometry.Point3d
    Dim cornerPnt2 As Autodesk.AutoCAD.Geometry.Point3d


    If actOK Then
      Dim rOpt As New Autodesk.AutoCAD.EditorInput.PromptPointOptions(getMsgStr(MsgStrPnt1))
      Dim rRes As Autodesk.AutoCAD.EditorInput.PromptPointResult = AcadDoc.Editor.GetPoint(rOpt)
      If rRes.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
        cornerPnt1 = rRes.Value
      Else
        actOK = False
      End If
    End If

    If actOK Then
      '2.Punkt abfragen
      Dim oRJInstance As New TORTERIO.TORTERIOAcadConn.TORTERIOAcJig.RectangleJig(AcadDoc, cornerPnt1, getMsgStr(MsgStrPnt2))

      ' Drag runs the jig interactively; the outcome is read from the jig's own ReturnStatus and
      ' Pnt2, and the Drag result is ignored.
      AcadDoc.Editor.Drag(oRJInstance)

      If oRJInstance.ReturnStatus = 2 Then
        actOK = False
      Else
        cornerPnt2 = oRJInstance.Pnt2
      End If
    End If

    If actOK Then
      returnList = New List(Of VGeom.VGeomPoint)
      Dim minX As Double = cornerPnt1.X
      If cornerPnt2.X < cornerPnt1.X Then minX = cornerPnt2.X

      Dim minY As Double = cornerPnt1.Y
      If cornerPnt2.Y < cornerPnt1.Y Then minY = cornerPnt2.Y

      Dim maxX As Double = cornerPnt2.X
      If cornerPnt1.X > cornerPnt2.X Then maxX = cornerPnt1.X

      Dim maxY As Double = cornerPnt2.Y
      If cornerPnt1.Y > cornerPnt2.Y Then maxY = cornerPnt1.Y

      returnList.Add(New VGeom.VGeomPoint(minX, minY))
      returnList.Add(New VGeom.VGeomPoint(maxX, maxY))

    End If

    Return returnList
  End Function

  ''' <summary>
  ''' Prompts once and returns the picked point as X and Y only, or Nothing on cancel or when the
  ''' document, editor or database is missing.
  ''' </summary>
  Public Shared Function getPoint(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                      MsgStr As String) _
                                      As VGeom.VGeomPoint
    Dim retPnt As VGeom.VGeomPoint = Nothing
    Dim actOK As Boolean = (Not AcadDoc Is Nothing AndAlso Not AcadDoc.Editor Is Nothing AndAlso Not AcadDoc.Database Is Nothing)

    Dim cornerPnt1 As Autodesk.AutoCAD.Geometry.Point3d


    If actOK Then
      Dim rOpt As New Autodesk.AutoCAD.EditorInput.PromptPointOptions(getMsgStr(MsgStr))
      Dim rRes As Autodesk.AutoCAD.EditorInput.PromptPointResult = AcadDoc.Editor.GetPoint(rOpt)
      If rRes.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
        cornerPnt1 = rRes.Value
      Else
        actOK = False
      End If
    End If


    If actOK Then
      retPnt = New VGeom.VGeomPoint(cornerPnt1.X, cornerPnt1.Y)
    End If

    Return retPnt
  End Function


  ''' <summary>
  ''' Returns the entered distance, or -1 on cancel or when the document is unusable. The prompt
  ''' refuses zero and negative input, so any successful result is above zero and cannot be confused
  ''' with -1. A defaultValue of zero or less offers no default.
  ''' </summary>
  Public Shared Function getDistValue(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal defaultValue As Double, MsgStr As String) As Double
    Dim retValue As Double = -1
    Dim actOK As Boolean = (Not AcadDoc Is Nothing AndAlso Not AcadDoc.Editor Is Nothing AndAlso Not AcadDoc.Database Is Nothing)

    If actOK Then
      Dim rOpt As New Autodesk.AutoCAD.EditorInput.PromptDistanceOptions(getMsgStr(MsgStr))
      If defaultValue > 0 Then
        rOpt.DefaultValue = defaultValue
        rOpt.UseDefaultValue = True
      End If

      rOpt.AllowZero = False
      rOpt.AllowNegative = False
      rOpt.AllowNone = False

      Dim rRes As Autodesk.AutoCAD.EditorInput.PromptDoubleResult = AcadDoc.Editor.GetDistance(rOpt)
      If Not rRes Is Nothing AndAlso rRes.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
        retValue = rRes.Value
      Else
        actOK = False
      End If
    End If

    Return retValue
  End Function

  ''' <summary>
  ''' Makes a prompt end in a colon and a space: "Punkt" becomes "Punkt: ", "Punkt:" becomes "Punkt:
  ''' ", and "Punkt: " is kept as it is. Str must not be Nothing.
  ''' </summary>
  Private Shared Function getMsgStr(ByVal Str As String) As String
    Dim retStr As String = Str
    If retStr.EndsWith(": ") Then
    ElseIf retStr.Trim.EndsWith(":") Then
      retStr = retStr.Trim & " "
    Else
      retStr = retStr.Trim & ": "
    End If

    Return retStr
  End Function


  ''' <summary>
  ''' Searches recursively under TORTERIOAcadAppsPath for BlockName &amp; ".DWG", and the first
  ''' match wins. Lookups differing only in case share one cache entry.
  ''' </summary>
  Public Shared Function findFileForBlockname(ByVal BlockName As String) As String
    Dim retName As String = ""

    ' BlockName must not be Nothing. A miss is not cached, so each later call for an unknown name
    ' searches the disk again and adds another message.
    If pBlockNamesFound.ContainsKey(BlockName.ToUpper) Then
      retName = pBlockNamesFound(BlockName.ToUpper)
    Else
      Dim DirectoryStr As String = My.Settings.TORTERIOAcadAppsPath

      ' GetFiles throws if TORTERIOAcadAppsPath is empty or does not exist, and with no handler
      ' here the exception reaches the caller.
      Dim foundFiles() As String = System.IO.Directory.GetFiles(
        DirectoryStr, BlockName & ".DWG", IO.SearchOption.AllDirectories)

      If foundFiles IsNot Nothing AndAlso foundFiles.Length > 0 Then
        retName = foundFiles(0)
        pBlockNamesFound.Add(BlockName.ToUpper, retName)
      Else
        TORTERIOMessaging.MessageAdd2("Blockname nicht gefunden: '" & BlockName & "'")
      End If
    End If

    Return retName
  End Function

  Private Shared pGisBase_PointBlock_FullFileName As String = ""
  Private Shared pGisBase_PointBlock_FullFileName_Evaluated As Boolean = False
  Private Shared pGisBase_PointBlock_FullFileName_notFoundMessageOut As Boolean = False
  ''' <summary>
  ''' Resolves the point block through findFileForBlockname and also requires the file to exist. The
  ''' path is kept after the first success. Its own not-found message is sent once, though failing
  ''' lookups retry and findFileForBlockname may add its message each time.
  ''' </summary>
  Public Shared Function getValisGisBase_PointBlockFileName() As String
    If pGisBase_PointBlock_FullFileName_Evaluated = False Then
      Dim foundBlockName As String = findFileForBlockname(ValisGisBase_Point_BlockName)

      If Not String.IsNullOrWhiteSpace(foundBlockName) AndAlso
         System.IO.File.Exists(foundBlockName) Then
        pGisBase_PointBlock_FullFileName = foundBlockName
        pGisBase_PointBlock_FullFileName_Evaluated = True
      End If


      If pGisBase_PointBlock_FullFileName_Evaluated = False Then
        pGisBase_PointBlock_FullFileName = ""
        If pGisBase_PointBlock_FullFileName_notFoundMessageOut = False Then
          TORTERIOMessaging.MessageAdd2("ValisGisBase_PointBlock nicht gefunden, Name: '" & ValisGisBase_Point_BlockName & "'")
          pGisBase_PointBlock_FullFileName_notFoundMessageOut = True
        End If
      End If
    End If

    Return pGisBase_PointBlock_FullFileName
  End Function


  Shared pSymbFolder As String = ""
  Shared pSymbFolderEvaluated As Boolean = False
  ''' <summary>
  ''' Returns TORTERIOAcadAppsPath with Symbols, HMap and Valis appended as subfolders, creating the
  ''' folder if it is absent. Creation errors are swallowed and judged only by the second existence
  ''' check. The path is cached after the first success. A failure yields an empty string and a new
  ''' message on every call, which makes the AppConstants block getters skip their search.
  ''' </summary>
  Public Shared Function getValisSymbolFolder() As String
    If pSymbFolderEvaluated = False Then
      Dim DirectoryStr As String = My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, IO.Path.Combine("Symbols", "HMap", "Valis"))
      If My.Computer.FileSystem.DirectoryExists(DirectoryStr) = False Then
        Try
          My.Computer.FileSystem.CreateDirectory(DirectoryStr)
        Catch ex As Exception

        End Try
      End If

      If My.Computer.FileSystem.DirectoryExists(DirectoryStr) Then
        pSymbFolder = DirectoryStr
        pSymbFolderEvaluated = True
      Else
        TORTERIOMessaging.MessageAdd2("Symbolverzeichnis nicht gefunden '" & DirectoryStr & "'")
        pSymbFolder = ""
      End If
    End If

    Return pSymbFolder
  End Function

End Class
End Namespace
