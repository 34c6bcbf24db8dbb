''' <summary>
''' Callback signatures: two take no arguments, two take a TreeNodeAd, one takes a Visio Application
''' and one takes a License.
''' </summary>
Public Delegate Sub AllSolutionDocsUnloadedHandler()

Public Delegate Sub DemoModeHandler()

Public Delegate Sub NodeExpandedEventHandler(ByVal nodeAd As TreeNodeAd)

Public Delegate Sub SolutionAppNotNeededHandler(ByVal visApp As Microsoft.Office.Interop.Visio.Application)

Public Delegate Sub TreeNodeDraggedEventHandler(ByVal nodeAd As TreeNodeAd)

Public Delegate Sub ValidLicenseFoundHandler(ByVal theLicense As License)
