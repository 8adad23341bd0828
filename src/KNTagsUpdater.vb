' Reacts to elements added in a Revit project, which are keynote tags under the trigger set in
' setUpUpdater. When a dropped node is pending, its keynote number is pushed into each new tag's
' keynote text, number and keynote parameters, and the user is asked before a different non-empty
' value is replaced. The node is then cleared, so one drop feeds one Execute. Tags whose key
' source is User also get their link data written through getKNInfoFromTag and
' writeElementGUIDData. SharedVars.ProcessedUpdaterOnce is set True whenever Execute returns.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class KNTagsUpdater
    Implements IUpdater
    ''' <summary>
    ''' Same add-in Guid as KNParmUpdater. setUpUpdater checks the updater id built on the next line
    ''' so that it does not register twice.
    ''' </summary>
    Private Shared m_appId As AddInId = New AddInId(New Guid("f78aec42-4200-4111-ad0a-97accf4b9c2e"))

    Private Shared m_updaterId As UpdaterId = New UpdaterId(m_appId, New Guid("948bee13-f710-44e4-8f9f-4a15021b46c5"))

    Public Sub Execute(ByVal data As UpdaterData) Implements Autodesk.Revit.DB.IUpdater.Execute
        ' checkLic(2) runs outside the Try, so anything it throws leaves Execute before
        ' ProcessedUpdaterOnce is set.
        checkLic(2)

        Try
            Dim doc As Document = data.GetDocument()
            If Not SharedVars.SharedDroppedNode Is Nothing Then
                ' CType throws if the node's Tag holds another type. The outer Catch then skips
                ' all work and leaves the dropped node set.
                Dim kinfo As cl_kn_NextGenDoc = CType(SharedVars.SharedDroppedNode.Tag, cl_kn_NextGenDoc)
                ' In a family document nothing is written and the dropped node stays set for a
                ' later call, as it also does when no ids were added.
                If doc.IsFamilyDocument = False Then
                    Dim addedElementIds As ICollection(Of ElementId) = data.GetAddedElementIds()
                    Dim s As String = Nothing
                    SharedVars.timer_attempts = 500


                    For Each oid In addedElementIds
                        Dim e As Element = doc.GetElement(oid)
                        Dim t As Transaction = New Transaction(doc, "Set Keynote")

                        Try
                            Try
                                ' VB compares a Nothing string as equal to "", so an unset
                                ' parameter and an empty one both skip the prompt. Example: a
                                ' current value "B" with dropped KeynoteNo "A" prompts, while a
                                ' current value "A" or an empty value gets "A" written silently.
                                Dim curText As String = e.Parameter(BuiltInParameter.KEYNOTE_TEXT).AsString()
                                If curText <> "" Then
                                    If curText <> kinfo.KeynoteNo Then
                                        ' Answering No ends the whole Execute. The remaining
                                        ' parameters and added ids are left unchanged, and the
                                        ' dropped node is cleared and the flag is set here
                                        ' because the lines below are not reached.
                                        If Not displayWarning(curText, kinfo.KeynoteNo) Then
                                            SharedVars.SharedDroppedNode = Nothing
                                            SharedVars.ProcessedUpdaterOnce = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                            ' If the read above threw, for example because the parameter is
                            ' missing, the prompt is skipped. This Set then fails into the outer
                            ' Catch and processing moves on to the next parameter.
                            e.Parameter(BuiltInParameter.KEYNOTE_TEXT).Set(kinfo.KeynoteNo)
                        Catch ex As Exception

                        End Try

                        Try
                            Try
                                ' Same check for the keynote number, so one element can prompt up
                                ' to three times, once for each parameter that holds a different
                                ' value.
                                Dim curText As String = e.Parameter(BuiltInParameter.KEYNOTE_NUMBER).AsString()
                                If curText <> "" Then
                                    If curText <> kinfo.KeynoteNo Then
                                        If Not displayWarning(curText, kinfo.KeynoteNo) Then
                                            SharedVars.SharedDroppedNode = Nothing
                                            SharedVars.ProcessedUpdaterOnce = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                            e.Parameter(BuiltInParameter.KEYNOTE_NUMBER).Set(kinfo.KeynoteNo)
                        Catch ex As Exception

                        End Try

                        Try
                            Try
                                ' As with the text and number parameters, the value written here
                                ' is KeynoteNo.
                                Dim curText As String = e.Parameter(BuiltInParameter.KEYNOTE_PARAM).AsString()
                                If curText <> "" Then
                                    If curText <> kinfo.KeynoteNo Then
                                        If Not displayWarning(curText, kinfo.KeynoteNo) Then
                                            SharedVars.SharedDroppedNode = Nothing
                                            SharedVars.ProcessedUpdaterOnce = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                            e.Parameter(BuiltInParameter.KEYNOTE_PARAM).Set(kinfo.KeynoteNo)
                        Catch ex As Exception

                        End Try


                        ' Clearing inside the loop ends the drop after the first element, yet
                        ' later added ids still use the kinfo captured above. The next Execute
                        ' then takes the Else path.
                        SharedVars.SharedDroppedNode = Nothing
                        Dim skp As Parameter = Nothing
                        skp = e.Parameter(BuiltInParameter.KEY_SOURCE_PARAM)
                        If Not skp Is Nothing Then
                            ' Only tags whose key source reads User get link data. A Nothing
                            ' lookup writes a "custom" record with empty values, and a failed
                            ' write is dropped.
                            If skp.AsString = "User" Then
                                Dim tagKeynoteInfo As cl_kn_NextGenDoc = getKNInfoFromTag(oid)
                                Try
                                    If Not tagKeynoteInfo Is Nothing Then
                                        writeElementGUIDData(tagKeynoteInfo.KeynoteParant, tagKeynoteInfo.KeynoteGUID, doc.GetElement(oid), tagKeynoteInfo.KeynoteNo, tagKeynoteInfo.KeynoteText)
                                    Else
                                        writeElementGUIDData("custom", Nothing, doc.GetElement(oid), "", "")
                                    End If
                                Catch ex As Exception

                                End Try


                            End If

                        End If

                    Next
                End If

            Else
                ' With no dropped node, keynote values are left alone and only link data is
                ' written for each added User-sourced element.
                If doc.IsFamilyDocument = False Then
                    Dim s As String = Nothing

                    Dim addedElementIds As ICollection(Of ElementId) = data.GetAddedElementIds()

                    For Each oid In addedElementIds
                        Dim skp As Parameter = Nothing
                        Dim e As Element = doc.GetElement(oid)

                        skp = e.Parameter(BuiltInParameter.KEY_SOURCE_PARAM)
                        If Not skp Is Nothing Then
                            If skp.AsString = "User" Then
                                Dim kinfo As cl_kn_NextGenDoc = getKNInfoFromTag(oid)
                                Try
                                    If Not kinfo Is Nothing Then
                                        writeElementGUIDData(kinfo.KeynoteParant, kinfo.KeynoteGUID, doc.GetElement(oid), kinfo.KeynoteNo, kinfo.KeynoteText)
                                    Else
                                        writeElementGUIDData("custom", Nothing, doc.GetElement(oid), "", "")
                                    End If
                                Catch ex As Exception

                                End Try


                            End If

                        End If
                    Next
                End If
            End If

        Catch ex As Exception
        End Try

        SharedVars.ProcessedUpdaterOnce = True
    End Sub

    ''' <summary>
    ''' Shows a modal Yes/No box and returns True only for Yes. Execute waits for the answer before
    ''' it touches the parameter.
    ''' </summary>
    Private Function displayWarning(ByVal oldtxt As String, ByVal newtxt As String) As Boolean
        Dim result As DialogResult = MessageBox.Show("You are about to replace Keynote " & oldtxt & " with new keynote " & newtxt & ".  This will effect all instances of this element in this project.  Are you sure you want to do this?", "Keynote Warning.", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = DialogResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetAdditionalInformation() As String Implements Autodesk.Revit.DB.IUpdater.GetAdditionalInformation
        Return "Dortedex - MasterKey"
    End Function

    Public Function GetChangePriority() As Autodesk.Revit.DB.ChangePriority Implements Autodesk.Revit.DB.IUpdater.GetChangePriority
        ' Annotations priority, unlike the free-standing-components priority of KNParmUpdater, so
        ' Revit ranks the two updaters differently.
        Return ChangePriority.Annotations
    End Function

    Public Function GetUpdaterId() As Autodesk.Revit.DB.UpdaterId Implements Autodesk.Revit.DB.IUpdater.GetUpdaterId
        Return m_updaterId
    End Function

    Public Function GetUpdaterName() As String Implements Autodesk.Revit.DB.IUpdater.GetUpdaterName
        Return "MasterKey"
    End Function
End Class
