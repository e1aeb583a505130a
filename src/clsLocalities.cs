/*
 * Holds the fixed list of locality names offered for selection.
 */
namespace ObteVio
{
    public class clsLocalities
    {
        /// <summary>
        /// 53 names: "Any" first, then United States and United Kingdom, then the rest in
        /// alphabetical order.
        /// </summary>
        public static string[] Localities = new string[] { "Any", "United States", "United Kingdom", "Argentina", "Australia", "Austria", "Belgium", "Brazil", "Canada", "Canada (Quebec)", "Chile", "China", "Columbia", "Czech Republic", "Denmark", "Estonia", "Finland", "Former Soviet Union", "France", "Germany", "Greece", "Hong Kong", "Hungary", "Iceland", "India", "Indonesia", "Iran", "Ireland", "Israel", "Italy", "Japan", "Korea", "Malaysia", "Mexico", "Netherlands", "New Zealand", "Norway", "Peru", "Philippines", "Poland", "Portugal", "Romania", "Russia", "Singapore", "Slovakia", "South Africa", "Spain", "Sweden", "Switzerland", "Taiwan", "Thailand", "Turkey", "Vietnam" };

    }
}
