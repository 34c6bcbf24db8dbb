''' <summary>
''' Holds the program's fixed strings and numbers as compile-time constants, grouped in nested
''' classes: Visio cell names, marker command strings, menu and dialog captions, messages, stencil
''' file names and text sizes. Many constants are built from others in this file, so changing a base
''' string such as SolutionPrefix, UserPrefix, PropPrefix or MsgBoxCaption changes every value built
''' on it. The Commands strings are what NDAD_Doc.MarkerEventDispatch matches, and the TextSizes
''' values are what it passes to VisioStyle.SetNDADFontSize.
''' </summary>
Public Class MyResources
    ''' <summary>
    ''' Ends with a dot, so each Commands value reads as this prefix plus a bare command name.
    ''' ClassDocFormula and ClassSolutionFormula hold the same text without the dot.
    ''' </summary>
    Public Const SolutionPrefix As String = "ZendeVex.Products.NetDocAD."
    Public Const ClassDocFormula As String = "ZendeVex.Products.NetDocAD"
    Public Const ClassSolutionFormula As String = "ZendeVex.Products.NetDocAD"
    Public Const PropertyListSeparator As String = "/;/"

    Public Class DemoMode
        Public Const DemoPropVal As String = "Demo value"
        Public Const DemoNodeNamePrefix As String = "Demo: "
    End Class

    Public Class License
        Public Const Key As String = "<LICENSE_KEY>"
        Public Const Vector As String = "<LICENSE_VECTOR>"
        Public Const UserProfileSeparator As String = "$"
        Public Const FileName As String = "NetDocAD.lic"
        Public Const Never As String = "Never"
        Public Const WarningDays As Integer = 5
        ''' <summary>
        ''' A Windows Forms file dialog filter, with the description and the pattern split by the
        ''' bar. The description shows FileName in parentheses, but the pattern *.lic lists every
        ''' .lic file, not only one named FileName.
        ''' </summary>
        Public Const FileFilter As String = "ZendeVex License Files (" & MyResources.License.FileName & ")|*.lic"

        Public Const NowLicensed As String = "NetDoc AD is now licensed!"
        Public Const InvalidLicFile As String = "This file is not a valid license file. NetDoc AD is still not licensed!"
        ''' <summary>
        ''' Begins with the full NowLicensed text, so the two messages change together.
        ''' </summary>
        Public Const NowLicensedCopyFile As String = NowLicensed & " The license file will be copied to the application directory."
    End Class

    ''' <summary>
    ''' Cell names for a shape's User section. Each bare name has a _User twin that prepends
    ''' UserPrefix, giving a reference such as User.ClassSolution.
    ''' </summary>
    Public Class UserCells
        Public Const UserPrefix As String = "User."

        Public Const ClassSolution As String = "ClassSolution"
        Public Const ClassSolution_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.ClassSolution
        ''' <summary>
        ''' A value rather than a cell name: the same text as ClassSolutionFormula, and so as
        ''' ClassDocFormula.
        ''' </summary>
        Public Const UserVal_ClassSolution As String = MyResources.ClassSolutionFormula


        Public Const ClassDoc As String = "ClassDocument"
        Public Const ClassDoc_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.ClassDoc


        ''' <summary>
        ''' A version value, kept apart from ClassDocVersion, which holds the cell name.
        ''' </summary>
        Public Const ClassDocVersionFormula As String = "2.0"
        ''' <summary>
        ''' Same text as NDAD_Version below, so ClassDocVersion_User and NDAD_Version_User both give
        ''' User.NDAD_Version and name one cell.
        ''' </summary>
        Public Const ClassDocVersion As String = "NDAD_Version"
        Public Const ClassDocVersion_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.ClassDocVersion


        Public Const ClassShape As String = "ClassShape"
        Public Const ClassShape_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.ClassShape

        Public Const MetricDoc As String = "isMetric"
        Public Const MetricDoc_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.MetricDoc

        Public Const NDAD_ExpansionState As String = "NDAD_ExpansionState"
        Public Const NDAD_ExpansionState_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.NDAD_ExpansionState

        Public Const NDAD_ADPath As String = "NDAD_ADPath"
        Public Const NDAD_ADPath_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.NDAD_ADPath

        ''' <summary>
        ''' A dotted name: with UserPrefix it gives User.NDAD_ADPath.Prompt, the Prompt cell of the
        ''' NDAD_ADPath row rather than its value.
        ''' </summary>
        Public Const NDAD_ADPath_Prompt As String = "NDAD_ADPath.Prompt"
        Public Const NDAD_ADPath_Prompt_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.NDAD_ADPath_Prompt

        Public Const NDAD_Version As String = "NDAD_Version"
        Public Const NDAD_Version_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.NDAD_Version

        ''' <summary>
        ''' With UserPrefix this gives User.Text.
        ''' </summary>
        Public Const DisplayText As String = "Text"
        Public Const DisplayText_User As String = MyResources.UserCells.UserPrefix & MyResources.UserCells.DisplayText

    End Class


    'Use these so we don't have to repeatedly add *.Prop to the cell ref.
    Public Class PropertyCells
        ''' <summary>
        ''' Prepended to the row names below, e.g. ADPropNames_Prop = Prop.NDAD_ADPropNames.
        ''' </summary>
        Public Const PropPrefix As String = "Prop."

        ''' <summary>
        ''' Same text as UserCells.NDAD_ADPath, so User.NDAD_ADPath and Prop.NDAD_ADPath are two
        ''' cells in different sections sharing one row name.
        ''' </summary>
        Public Const ADPath As String = "NDAD_ADPath"
        ''' <summary>
        ''' Each label string pairs with the row name above it: ADPathLabel with ADPath, and
        ''' ADPropUpdateLabel with ADPropUpdate.
        ''' </summary>
        Public Const ADPathLabel As String = "AD Path"

        'These used to be on a User row. We moved it to the master document so that the
        'values are not accidentally deleted from the master shape.
        Public Const ADPropUpdate As String = "NDAD_ADPropUpdate"
        Public Const ADPropUpdateLabel As String = "AD Properties Last Updated"

        Public Const ADPropNames As String = "NDAD_ADPropNames"
        Public Const ADPropNames_Prop As String = PropPrefix & MyResources.PropertyCells.ADPropNames

        Public Const ADPropValues As String = "NDAD_ADPropValues"
        ''' <summary>
        ''' ADPropNames and ADPropValues have _Prop twins, built like the _User twins in UserCells
        ''' but with PropPrefix.
        ''' </summary>
        Public Const ADPropValues_Prop As String = PropPrefix & MyResources.PropertyCells.ADPropValues


        'When we add each of these user cells to the PropList, give each an ADProp name.
        Public Const ADPropPrefix As String = "NDAD_ADProp_"
    End Class

    ''' <summary>
    ''' Each command is SolutionPrefix plus a name. MarkerEventDispatch compares the part of a
    ''' context string before the bar with these values, so none may contain a bar. The values must
    ''' all differ, or only the first matching Case runs.
    ''' </summary>
    Public Class Commands
        Public Const ADExplorerWin As String = SolutionPrefix & "ADExplorerWin"
        Public Const ADPropsWin As String = SolutionPrefix & "ADPropsWin"
        Public Const Expand As String = SolutionPrefix & "Expand"
        Public Const Collapse As String = SolutionPrefix & "Collapse"
        Public Const Refresh As String = SolutionPrefix & "Refresh"
        Public Const SelAllChildren As String = SolutionPrefix & "SelAllChildren"

        Public Const LayoutChildren As String = SolutionPrefix & "LayoutChildren"
        Public Const LayoutSel As String = SolutionPrefix & "LayoutSel"
        Public Const LayoutPage As String = SolutionPrefix & "LayoutPage"

        Public Const Options As String = SolutionPrefix & "Options"

        Public Const TextSmall As String = SolutionPrefix & "TextSmall"
        Public Const TextMed As String = SolutionPrefix & "TextMed"
        Public Const TextLarge As String = SolutionPrefix & "TextLarge"

        Public Const ADProps As String = SolutionPrefix & "ADProps"
        Public Const ADCallout As String = SolutionPrefix & "ADCallout"
        ''' <summary>
        ''' Here the member name and the text after the prefix differ: the value ends in
        ''' ConfigCallout, which selects EditAdCallout in MarkerEventDispatch.
        ''' </summary>
        Public Const ADConfigCallout As String = SolutionPrefix & "ConfigCallout"

        Public Const Help As String = SolutionPrefix & "Help"
        Public Const About As String = SolutionPrefix & "About"

    End Class

    ''' <summary>
    ''' Menu captions whose members share their names with the Commands members.
    ''' </summary>
    Public Class Menu
        Public Const MainMenuCaption As String = "NetDoc AD"
        Public Const ADExplorerWin As String = "Show AD Explorer"
        Public Const ADPropsWin As String = "Show AD Properties"
        Public Const Expand As String = "Expand"
        Public Const Collapse As String = "Collapse"
        Public Const Refresh As String = "Refresh AD Properties..."
        Public Const SelAllChildren As String = "Select All Children"

        Public Const LayoutChildren As String = "Layout Children"
        Public Const LayoutSel As String = "Layout Selection"
        Public Const LayoutPage As String = "Layout Page"

        Public Const Options As String = "Options..."

        Public Const TextSmall As String = "Text Small"
        Public Const TextMed As String = "Text Medium"
        Public Const TextLarge As String = "Text Large"

        Public Const ADProps As String = "AD Properties..."
        Public Const ADCallout As String = "Add AD Property Callout"

        Public Const Help As String = "Help"
        Public Const About As String = "About ZendeVex NetDoc AD..."
    End Class

    Public Class MenuContextTree
        Public Const Expand1 As String = "Expand 1 Level"
        Public Const Expand2 As String = "Expand 2 Levels"
        Public Const Expand3 As String = "Expand 3 Levels"
        Public Const CollapseAll As String = "Collapse All"

    End Class

    ''' <summary>
    ''' The support and comments entries each come as a lead-in message, an address and, for e-mail,
    ''' a subject line.
    ''' </summary>
    Public Class DialogAbout
        Public Const Copyright As String = "NetDoc AD 2.1.3, © 2006 by ZendeVex e.K.."
        Public Const SupportWebMsg As String = "For support, please contact: "
        Public Const SupportWebAddr As String = "www.zendevex.de"
        Public Const SupportEmailMsg As String = "or contact: "
        Public Const SupportEmailAddr As String = "support@zendevex.de"
        Public Const SupportEmailSubject As String = "NetDoc AD Support"
        Public Const CommentsEmailMsg As String = "For comments, ideas, and feature requests, contact: "
        Public Const CommentsEmailAddr As String = "support@zendevex.de"
        Public Const CommentsSubject As String = "NetDoc AD Comments"

        Public Const CmdViewLog As String = "View log file..."
        Public Const CmdClearLog As String = "Clear log file"
        Public Const CmdUpdateLic As String = "Update license file..."

    End Class

    Public Class DialogCommon
        Public Const CmdOK As String = "OK"
        Public Const CmdCancel As String = "Cancel"
        ''' <summary>
        ''' Same text as ErrorMessages.MsgBoxCaption and Menu.MainMenuCaption. The three are
        ''' separate constants, so each must be changed on its own.
        ''' </summary>
        Public Const DlgCaption As String = "NetDoc AD"
    End Class

    Public Class DialogLogin
        Public Const LblUser As String = "User Name:"
        Public Const LblServer As String = "Directory path:"
        Public Const LblPwd As String = "Password:"

        Public Const RbUseCurrent As String = "Use current credentials"
        Public Const RbUseLogin As String = "Enter login credentials"

    End Class

    Public Class DialogLicenseKey
        Public Const DlgCaption As String = "NetDoc AD License"
        Public Const LblMessage As String = "Your product is not currently licensed. You may request a license file from ZendeVex via e-mail, or if you already received an NetDocAD.lic file, you can browse to it right now."

        Public Const LblDomain As String = "Domain:"
        Public Const LblUser As String = "User:"
        Public Const LblMachine As String = "Machine:"

        Public Const LblRequest As String = "Request license key file:"
        Public Const LblLocate As String = "Locate license key file:"

        Public Const CmdBrowse As String = "Browse..."
        Public Const Msg_ProductLicensed As String = "Your product is now licensed!"

    End Class


    ''' <summary>
    ''' MsgBoxCaption is both the message box title and the product name inside the messages below,
    ''' so editing it changes both.
    ''' </summary>
    Public Class ErrorMessages
        Public Const MsgBoxCaption As String = "NetDoc AD"
        ''' <summary>
        ''' The two vbCrLf pairs leave one blank line between the statement and the contact line.
        ''' InvalidLicense and LicenseFileNotfound are built the same way.
        ''' </summary>
        Public Const ExpiredLicense As String = "Your license has expired. " & MyResources.ErrorMessages.MsgBoxCaption & " will no longer function." & vbCrLf & vbCrLf & "Please contact: support@ZendeVex.de"
        Public Const InvalidLicense As String = "Your license file is invalid. " & MyResources.ErrorMessages.MsgBoxCaption & " will no longer function." & vbCrLf & vbCrLf & "Please contact: support@ZendeVex.de"
        Public Const LicenseFileNotfound As String = "Your license file could not be found. " & MyResources.ErrorMessages.MsgBoxCaption & " will no longer function." & vbCrLf & vbCrLf & "Please contact: support@ZendeVex.de"

        Public Const LoginFailedIntro As String = "Your login failed, with the following error:"
        Public Const ExpiresOn As String = "This version of " & MyResources.ErrorMessages.MsgBoxCaption & " will expire soon!"
        Public Const ExpDate As String = "Expiration date: "

        Public Const CantFindNode As String = "Can't find this node in the active directory. Perhaps it no longer exists?"
        Public Const CantFindHelpFile As String = "Can't find the help file:"
        Public Const NeedsVisioPro As String = MyResources.ErrorMessages.MsgBoxCaption & " requires Visio 2003 Professional Edition."

        Public Const UnknownError As String = "An unknown error occurred!"

    End Class

    ''' <summary>
    ''' Bare file names with no folders, paired as _M and _U, or Metric and Imperial.
    ''' </summary>
    Public Class FileNames
        Public Const NDAD_Stencil_Metric As String = "NDAD_M.vss"
        Public Const NDAD_Stencil_Imperial As String = "NDAD_U.vss"
        ''' <summary>
        ''' NDAD_Doc.m_showHelp looks for this file in the folder of the executing assembly.
        ''' </summary>
        Public Const NDAD_Help As String = "Help.pdf"

        Public Const ADObjects_M As String = "ADO_M.VSS"
        Public Const ADObjects_U As String = "ADO_U.VSS"

        Public Const EXCObjects_M As String = "EXCOBJ_M.VSS"
        Public Const EXCObjects_U As String = "EXCOBJ_U.VSS"

        Public Const ADSiteObjects_M As String = "ADS_M.VSS"
        Public Const ADSiteObjects_U As String = "ADS_U.VSS"


    End Class

    ''' <summary>
    ''' Font sizes passed to VisioStyle.SetNDADFontSize by the TextSmall, TextMed and TextLarge
    ''' commands, ordered Small &lt; Med &lt; Large.
    ''' </summary>
    Public Class TextSizes
        Public Const Large As Integer = 10
        Public Const Med As Integer = 6
        Public Const Small As Integer = 4

    End Class
End Class
