' Stand-in for tsWPF (the maker's WPF framework): the XML namespaces its types are reached by from XAML.
Imports System.Windows.Markup
<Assembly: XmlnsDefinition("http://www.mellevik.com/", "tsWPF")>
<Assembly: XmlnsDefinition("http://obvaren.com/windows/", "tsWPF")>
