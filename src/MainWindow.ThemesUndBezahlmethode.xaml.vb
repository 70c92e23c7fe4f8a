' Switches the application-wide Fluent ribbon theme at run time by swapping a merged resource
' dictionary, and declares the Bezahlmethode enum nested in MainWindow.
Imports System.Windows

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

    ''' <summary>
    ''' Appends the Black theme dictionary and then removes the entry at index 0, so the prior theme
    ''' must sit first in MergedDictionaries. If the collection were empty, RemoveAt(0) would drop
    ''' the theme just added. BeginInit and EndInit group both changes into one resource update.
    ''' </summary>
    Friend Shared Sub BlackRibbon()
        System.Windows.Application.Current.Resources.BeginInit()
        Dim themeDictionary As ResourceDictionary = New ResourceDictionary()
        themeDictionary.Source = New Uri("pack://application:,,,/Fluent;component/Themes/Office2010/Black.xaml")
        System.Windows.Application.Current.Resources.MergedDictionaries.Add(themeDictionary)
        System.Windows.Application.Current.Resources.MergedDictionaries.RemoveAt(0)
        System.Windows.Application.Current.Resources.EndInit()
    End Sub

    ''' <summary>
    ''' Same swap and index-0 rule as BlackRibbon.
    ''' </summary>
    Friend Shared Sub ApplySilverTheme()
        System.Windows.Application.Current.Resources.BeginInit()
        Dim themeDictionary As ResourceDictionary = New ResourceDictionary()
        themeDictionary.Source = New Uri("pack://application:,,,/Fluent;component/Themes/Office2010/Silver.xaml")
        System.Windows.Application.Current.Resources.MergedDictionaries.Add(themeDictionary)
        System.Windows.Application.Current.Resources.MergedDictionaries.RemoveAt(0)
        System.Windows.Application.Current.Resources.EndInit()
    End Sub

    ''' <summary>
    ''' Same swap and index-0 rule as BlackRibbon.
    ''' </summary>
    Friend Shared Sub BlueRibbon()
        System.Windows.Application.Current.Resources.BeginInit()
        Dim themeDictionary As ResourceDictionary = New ResourceDictionary()
        themeDictionary.Source = New Uri("pack://application:,,,/Fluent;component/Themes/Office2010/Blue.xaml")
        System.Windows.Application.Current.Resources.MergedDictionaries.Add(themeDictionary)
        System.Windows.Application.Current.Resources.MergedDictionaries.RemoveAt(0)
        System.Windows.Application.Current.Resources.EndInit()
    End Sub

    ''' <summary>
    ''' The values run in declaration order, so Bar is 0 and Uknown is 3 when stored or cast as
    ''' integers.
    ''' </summary>
    Public Enum Bezahlmethode
        Bar
        Unbar
        Online
        Uknown
    End Enum

End Class
