/* Stand-in for Telerik's client side: dialogs, $find objects, windows, context menu, tabs. */
