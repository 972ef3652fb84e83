Imports RalsaTec.API.Merge
Imports System.Web.UI

Namespace API.Emails

    ''' <summary>
    ''' The send overloads differ in how the recipient is given. ConstituentRecordID is a String
    ''' naming a constituent record. UserID is an Integer from the application's users table, not a
    ''' constituent record and not a web user name. Send takes an explicit address and name. Each
    ''' send returns the id of the queued e-mail.
    ''' </summary>
    Public MustInherit Class EmailJob

        ''' <summary>
        ''' Adds the Email to the email queue, with the specified constituent as the recipient and the specified template.
        ''' </summary>
        ''' <param name="TemplateID">Use the template ID to identify the email that eltelix.viewreply is used check if there is an actual ResponseTrackingCode</param>   
        ''' <param name="ConstituentRecordID">The site user (constituent) who will receive the Email.</param>
        ''' <returns>The ID of the e-mail in the queue.</returns>
        Public MustOverride Function SendConstituentEmail(ByVal Page As Page, ByVal TemplateID As Integer, ByVal ConstituentRecordID As String) As Integer


        ''' <summary>
        ''' Adds the Email to the email queue, with the specified constituent as the recipient and the specified template.
        ''' Takes a custom merge data object allowing for personalisation of the template.
        ''' </summary>
        ''' <param name="TemplateID">Use the template ID to identify the email that eltelix.viewreply is used check if there is an actual ResponseTrackingCode</param>
        ''' <param name="CustomMergeData">A merge data class overriding the site defaults.</param>
        ''' <returns>The ID of the e-mail in the queue.</returns>
        Public MustOverride Function SendConstituentEmail(ByVal Page As Page, ByVal TemplateID As Integer, ByVal ConstituentRecordID As String, ByVal CustomMergeData As RalsaTec.API.Merge.MergeData) As Integer

        ''' <summary>
        ''' The email sent to this user will be sent to their primary eltelix email address
        ''' </summary>
        ''' <param name="Page">The page object</param>
        ''' <param name="TemplateID">The template to merge.</param>
        ''' <param name="UserID">Your App will have a user ID. This is not a Eltelix Web User Name. It refers to user records (users table) not constituent records.</param>
        ''' <returns>The ID of the e-mail in the queue.</returns>
        Public MustOverride Function SendUserEmail(ByVal Page As Page, ByVal TemplateID As Integer, ByVal UserID As Integer) As Integer

        ''' <summary>
        ''' The email sent to this user will be sent to their primary eltelix email address
        ''' </summary>
        ''' <param name="Page">The page object</param>
        ''' <param name="TemplateID">The template to merge.</param>
        ''' <param name="UserID">Your App will have a user ID. This is not a Eltelix Web User Name. It refers to user records (users table) not constituent records.</param>
        ''' <returns>The ID of the e-mail in the queue.</returns>
        Public MustOverride Function SendUserEmail(ByVal Page As Page, ByVal TemplateID As Integer, ByVal UserID As Integer, ByVal CustomMergeData As RalsaTec.API.Merge.MergeData) As Integer


        ''' <summary>
        ''' Build and send an e-mail (Merge Language in the subject is not supported as this time)
        ''' </summary>
        ''' <param name="Page">The page object</param>
        ''' <param name="TemplateID">The template to merge.</param>
        ''' <param name="RecipientEmailAddress">The recipent of the email used check if there is an actual ResponseTrackingCode</param>
        ''' <param name="RecipientName">The recipent name</param>
        ''' <param name="CustomMergeData">Custom merge data</param>
        ''' <returns>The ID of the e-mail in the queue.</returns>
        Public MustOverride Function Send(ByVal Page As Page, ByVal TemplateID As Integer, ByVal RecipientEmailAddress As String, ByVal RecipientName As String, ByVal CustomMergeData As RalsaTec.API.Merge.MergeData) As Integer


        ''' <summary>
        ''' gets an email template by name (short name) without sending the email
        ''' </summary>
        ''' <param name="TemplateID">The template to merge.</param>
        ''' <param name="ConstituentRecordID">The record used to merge the email.</param>
        ''' <param name="CustomMergeData">not implemented yet. set to nothing</param>
        ''' <returns>The text of the email</returns>
        Public MustOverride Function PreviewConstituentEmailText(ByVal Page As Page, ByVal TemplateID As Integer, ByVal ConstituentRecordID As String, ByVal CustomMergeData As RalsaTec.API.Merge.MergeData) As String

        ''' <summary>
        ''' Get the status of the email job.
        ''' </summary>
        ''' <returns>Returns a single letter from the status codes below. ***NOTE*** that some can be one of several options.
        ''' Pending - The e-mail job is waiting to be processed by the server.
        ''' InProcess or Submitted - The e-mail job is currently being processed by the server.
        ''' Canceled - The e-mail job was manually canceled by an administrator before it could be sent. Once canceled, the status will not return to Pending or Delayed or Paused.
        ''' Failed_NotSubmitted or DeliveredToEmailServer or Failed_Timeout - The e-mail job has failed. The e-mail address to which this job is being sent may be invalid.
        ''' Complete or NotFound - The e-mail job has completed successfully.
        ''' Delayed - Could not push out mail but not failed yet
        ''' Paused - The e-mail job has been paused.
        ''' Unknown - There is a definitive status in the database but its something this enum does not know about. This means the database is newer than the code :-)
        ''' </returns>
        Public MustOverride Function GetStatus(ByVal EmailJobID As Integer) As String

    End Class

End Namespace
