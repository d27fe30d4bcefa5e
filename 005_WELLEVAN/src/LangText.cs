using System;
using System.Windows.Markup;

namespace YamlIO
{
    // XAML text by number ({yamlIo:LangText 41619}). The texts are hidden and not shipped, so this gives the marker "GB" + id,
    // the same as GB.I(id).
    [MarkupExtensionReturnType(typeof(string))]
    public class LangText : MarkupExtension
    {
        public LangText(int id)
        {
            Id = id;
        }

        public int Id { get; set; }

        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            return "GB" + Id;
        }
    }
}
