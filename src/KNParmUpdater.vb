' Runs as a Revit updater on modified elements and keeps the link data written by
' writeElementGUIDData in step with the keynote info resolved for each one. Elements with a
' keynote parameter are looked up through getKNInfoFromElement, and elements whose key source is
' User are looked up again through getKNInfoFromTag. A lookup that returns Nothing writes a
' "custom" record with empty values, while Orphaned entries are skipped. Exceptions are caught and
' not reported.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class KNParmUpdater
    Implements IUpdater
    ''' <summary>
    ''' Shares its add-in Guid with KNTagsUpdater, so only the updater Guid on the next line tells
    ''' the two updaters apart in Revit's registry.
    ''' </summary>
    Private Shared m_appId As AddInId = New AddInId(New Guid("f78aec42-4200-4111-ad0a-97accf4b9c2e"))

    Private Shared m_updaterId As UpdaterId = New UpdaterId(m_appId, New Guid("24b3eaa1-b364-4051-bd40-37ab8f0ef599"))

    Public Sub Execute(ByVal data As UpdaterData) Implements Autodesk.Revit.DB.IUpdater.Execute
        Try
            ' While ManRefresh is True, or no specification keynotes are loaded (a failed download),
            ' no modified element is processed at all, so elements keep their link data.
            If SharedVars.ManRefresh = False AndAlso SharedVars.kn_NextGenDoc.Count > 0 Then
                Dim doc As Document = data.GetDocument()
                Dim modifiedElementIds As ICollection(Of ElementId) = data.GetModifiedElementIds()

                ' An id that no longer resolves gives a Nothing element, and e.Parameter then
                ' throws into the outer Catch, so every id after it in this batch is skipped.
                For Each oid In modifiedElementIds
                    Dim keynoteParameter As Parameter = Nothing
                    Dim e As Element = doc.GetElement(oid)

                    keynoteParameter = e.Parameter(BuiltInParameter.KEYNOTE_PARAM)
                    If Not keynoteParameter Is Nothing Then
                        Dim kinfo As cl_kn_NextGenDoc

                        kinfo = getKNInfoFromElement(oid)

                        Try
                            If Not kinfo Is Nothing Then
                                ' Orphaned entries keep whatever link data the element already
                                ' has, because no write happens for them.
                                If kinfo.KeynoteType = "Orphaned" Then
                                Else
                                    writeElementGUIDData(kinfo.KeynoteParant, kinfo.KeynoteGUID, doc.GetElement(oid), kinfo.KeynoteNo, kinfo.KeynoteText)
                                End If

                            Else
                                writeElementGUIDData("custom", Nothing, doc.GetElement(oid), "", "")
                            End If
                        Catch ex As Exception
                            ' If the resolved write throws, a second attempt writes the "custom"
                            ' record instead, and an error from that attempt is dropped.
                            Try
                                writeElementGUIDData("custom", Nothing, doc.GetElement(oid), "", "")
                            Catch exx As Exception

                            End Try


                        End Try
                    End If
                    Dim skp As Parameter = Nothing
                    ' Runs for the same element after the keynote-parameter block, so an element
                    ' with both parameters can be written twice, with the tag-based values written
                    ' last.
                    skp = e.Parameter(BuiltInParameter.KEY_SOURCE_PARAM)
                    If Not skp Is Nothing Then
                        If skp.AsString = "User" Then
                            Dim kinfo As cl_kn_NextGenDoc
                            kinfo = getKNInfoFromTag(oid)
                            Try
                                If Not kinfo Is Nothing Then

                                    ' Here both Orphaned and Removed are skipped, and unlike the
                                    ' block above, a failed write gets no "custom" fallback.
                                    If kinfo.KeynoteType = "Orphaned" Then
                                    ElseIf kinfo.KeynoteType = "Removed" Then

                                    Else
                                        writeElementGUIDData(kinfo.KeynoteParant, kinfo.KeynoteGUID, doc.GetElement(oid), kinfo.KeynoteNo, kinfo.KeynoteText)
                                    End If
                                Else
                                    writeElementGUIDData("custom", Nothing, doc.GetElement(oid), "", "")
                                End If
                            Catch ex As Exception

                            End Try


                        End If

                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Function GetAdditionalInformation() As String Implements Autodesk.Revit.DB.IUpdater.GetAdditionalInformation
        Return "MasterKeyver2"
    End Function

    ''' <summary>
    ''' Groups this updater with free-standing components rather than annotations, unlike
    ''' KNTagsUpdater, which affects where Revit runs it relative to other updaters.
    ''' </summary>
    Public Function GetChangePriority() As Autodesk.Revit.DB.ChangePriority Implements Autodesk.Revit.DB.IUpdater.GetChangePriority
        Return ChangePriority.FreeStandingComponents
    End Function

    Public Function GetUpdaterId() As Autodesk.Revit.DB.UpdaterId Implements Autodesk.Revit.DB.IUpdater.GetUpdaterId
        Return m_updaterId
    End Function

    Public Function GetUpdaterName() As String Implements Autodesk.Revit.DB.IUpdater.GetUpdaterName
        Return "Calnonor Update"
    End Function
End Class
