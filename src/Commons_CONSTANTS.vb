Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Partial Module Commons

   ''' <summary>
   ''' Both start with a backslash, so joining them to a base key path needs no extra separator.
   ''' </summary>
   Friend Const T_MMVER = "MMVER"

   'am
   Friend Const T_MMBaseKey = "Software\Mindjet\MindManager\9"
   'pm
   Friend Const T_MMResourceLanguageValue As String = "ResourceLanguage"
   'os
   Friend Const T_MMLocalLibraryDirectory As String = "LocalLibraryDirectory"

   ' MM9 SETTINGS in REGISTRY
   ' COMPLEX PaneGUI/Options ==> COMPLEX PaneGUI/Settings for all panes
   '   Current Dock on Main
   '   each pane: TOP, HEIGHT, LEFT
   '   Fonts used
   '   Styles used
   '   Symbols used -- and matching to snapshots
   Friend Const T_MMSettingsKey As String = "\Settings"

   Friend Const T_MMMapFavoritesKey As String = "\Template\Map Favorites"
   Friend Const T_MMPackagesKey As String = "\Template\Packages"

   ' for ability to reverse encryption of registry keys
   Friend Const T_Scramble = "dk9w &i*"

   ' when I need a number that can't be any recorded index
   Friend Const N_NoIndex = -9999

   ''' <summary>
   ''' Sixteen characters, one for each hex digit value 0 to F. f_PlugBoard swaps digit n for the
   ''' character at index n, so changing this string changes every f_Hash result.
   ''' </summary>
   Private Const T_PlugBoard As String = "9C5BF2A7E0631D84"

   Friend Const T_ChmFileExt = ".chm"
   Friend Const T_ChmApp = "hh.exe"

   Friend Enum enumMapConfigurationMethod
      mcm_ConfigurationDialogue
      mcm_ActiveLegends
   End Enum

End Module
