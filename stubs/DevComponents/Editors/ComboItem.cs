// Stand-in for DevComponents DotNetBar: ComboItem, a text item for combo boxes.
namespace DevComponents.Editors
{
    public class ComboItem
    {
        public ComboItem(string text) { Text = text; }
        public string Text { get; set; }
        public override string ToString() => Text;
    }
}
