' Holds compile-time constants shared by the modules and toolbox code. These cover display titles,
' the add-in file name, support and web locations, installer and tool file names, a development
' version string and three feature switches. The class has no logic and cannot be instantiated.
' Folders uses the add-in file name to decide whether a registry install path is accepted.
Option Explicit On
Option Infer Off
Option Strict On

Friend NotInheritable Class SharedConstant

#Region "Private Constants"

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; members are Const and are
    ''' reached through the type name.
    ''' </summary>
    Private Sub New()

    End Sub

    '*******************************************************************
    '*
    '       Global constants used by both Modules and Toolbox
    '*
    '*******************************************************************

    Friend Const syrinorBestPracticeModellingTitleStr As String = "Best Practice Modelling"

    Friend Const syrinorBestPracticeModellingShortTitleStr As String = "SYRINOR"

    Friend Const syrinorBestPracticeModellingXLADescriptionStr As String = "Best Practice Modelling"

    ''' <summary>
    ''' Folders._InstallDirectory accepts an install path only if this file exists in it, so
    ''' renaming the file makes install lookup fail.
    ''' </summary>
    Friend Const syrinorBestPracticeModellingXLAShortFileNameStr As String = "SYRINOR.xlam"

    Friend Const bpmmCBPMSupportMailtoAddressStr As String = "mailto:support@vendor.example"
    Friend Const bpmmCBPMSupportEmailAddressStr As String = "support@vendor.example"

    '*  The following are kept here for reference purposes, but are not otherwise used in the current version.
    Friend Const bpmmCBPMUpdatesSupportWebsiteStr As String = "https://www.vendor.example/software/updates"

    Friend Const bpmmCBPMUpdateFileFolderURIStr As String = "https://www.vendor.example/software_updates"

    ''' <summary>
    ''' Installer file names begin with this prefix and its hyphen and end with the extension below.
    ''' </summary>
    Friend Const bpmmCBPMInstallerFileNameStartStr As String = "SYRINOR" & "-"

    Friend Const bpmmCBPMInstallerFileNameExtensionStr As String = ".msi"

    Friend Const bpmmCBPMCurrentVersionFileURIStr As String = "https://www.vendor.example/software_updates/version.txt"

    Friend Const syrinorSYRINORWebsiteURLStr As String = "https://www.vendor.example"
    Friend Const syrinorSYRINORWebsiteLoginURLStr As String = "https://www.vendor.example/login"

    Friend Const syrinorSYRINORWebsiteSoftwarePackagesURLPartStr As String = "https://www.vendor.example/software/packages"
    Friend Const syrinorSYRINORWebsiteSoftwarePackagesDestinationURLPartStr As String = "software/packages"

    ''' <summary>
    ''' Built from the packages constant at compile time, so it always extends that value by one
    ''' more segment.
    ''' </summary>
    Friend Const VstrWebsiteSoftwareTrialUrl As String = syrinorSYRINORWebsiteSoftwarePackagesURLPartStr & "/30_day_trial"

    Friend Const syrinorCodeSignCertificate As String = "syrinorCertificate.cer"

    Friend Const bpmmCBPMConfigureExeFileNameStr As String = "syrinorConfigure.exe"

    '* This should always end in {1.0.0.0}.
    Friend Const syrinorDevelopmentVersionStr As String = "1.0.0.0"

    ''' <summary>
    ''' Boolean switches fixed at compile time; changing one takes effect only after a rebuild.
    ''' </summary>
    Friend Const VfEnableUndo As Boolean = True

    Friend Const VfPluginsUseHeadingMapping As Boolean = True

    Friend Const VfSpotlightShouldPromptInDebug As Boolean = False

#End Region

End Class
