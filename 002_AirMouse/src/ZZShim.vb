' TEMPORARY compile shim: each block is replaced by the real code of its owner, then deleted.
' ===== BLOCK input (issue 4) =====
' ===== BLOCK app (issue 5) =====
' ===== BLOCK files (issue 6) =====
' ===== BLOCK media frmMain (issue 7) =====
' ===== BLOCK settings (issue 8) =====
