<?xml version="1.0" encoding="utf-8"?>
<PTWorkspace>
  <version>2</version>
  <revision>1</revision>
  <blankTemplateDescription>An empty workspace with the default styles.</blankTemplateDescription>
</PTWorkspace>
