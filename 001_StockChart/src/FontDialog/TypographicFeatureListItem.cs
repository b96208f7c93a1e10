/*
 * A TextBlock that shows a typographic feature's display name and carries the dependency property
 * that feature selects. Its comparison orders items by display name, ignoring case in the current
 * culture, so lists of them can be sorted.
 */
using System.Windows.Controls;
using System.Windows;
using System;
using System.Globalization;

namespace FontDialog
{
    internal class TypographicFeatureListItem : TextBlock, IComparable
    {
        private readonly string _displayName;
        private readonly DependencyProperty _chooserProperty;

        public TypographicFeatureListItem(string displayName, DependencyProperty chooserProperty)
        {
            _displayName = displayName;
            _chooserProperty = chooserProperty;
            this.Text = displayName;
        }

        public DependencyProperty ChooserProperty
        {
            get
            {
                return _chooserProperty;
            }
        }

        public override string ToString()
        {
            return _displayName;
        }

        #region IComparable Members

        int IComparable.CompareTo(object obj)
        {
            // Compares against obj.ToString(), so any object is ordered by its string form; a null
            // obj throws.
            return String.Compare(_displayName, obj.ToString(), true, CultureInfo.CurrentCulture);
        }

        #endregion IComparable Members
    }
}
