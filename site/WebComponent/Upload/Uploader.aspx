Marker: this page is precompiled into bin/App.dll.
