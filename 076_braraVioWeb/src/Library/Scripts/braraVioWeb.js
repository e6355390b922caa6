// The web client's own client functions, which the code-behind writes calls of into the pages
// (generateFramePage and its partial files); loaded by generateFramePage.aspx after jQuery.
