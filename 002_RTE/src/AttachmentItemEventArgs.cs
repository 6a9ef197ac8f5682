/*
 * Pairs a required AttachmentItem with a settable AttachmentItemBehavior that starts as None.
 */
using System;

namespace RTE
{
    internal class AttachmentItemEventArgs
    {
        private AttachmentItem _item;
        private AttachmentItemBehavior _behavior = AttachmentItemBehavior.None;

        public AttachmentItemEventArgs(AttachmentItem item)
        {
            // Null is rejected here, and _item is assigned only in this constructor, so Item never
            // returns null.
            if (item == null) throw new ArgumentNullException("item");
            _item = item;
        }
        public AttachmentItem Item
        {
            get
            {
                return _item;
            }
        }
        public AttachmentItemBehavior Behavior
        {
            get
            {
                return _behavior;
            }
            set
            {
                _behavior = value;
            }
        }
    }
}
