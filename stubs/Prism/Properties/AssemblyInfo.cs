// Stands for the XAML namespace of Prism.Wpf/Prism.Unity, so XAML can write
// xmlns:prism="http://prismlibrary.com/" (e.g. <prism:PrismApplication> in App.xaml).
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://prismlibrary.com/", "Prism.Unity")]
[assembly: XmlnsDefinition("http://prismlibrary.com/", "Prism.Mvvm")]
[assembly: XmlnsPrefix("http://prismlibrary.com/", "prism")]
