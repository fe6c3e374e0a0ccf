' Stand-in for Crownwood DotNetMagic's Common.VisualStyle (not served by any registry): the look names a TabControl's Style takes.
Namespace Global.Crownwood.DotNetMagic.Common

    Public Enum VisualStyle
        Plain = 0
        IDE = 1
        IDE2005 = 2
        Office2003 = 3
    End Enum

End Namespace
