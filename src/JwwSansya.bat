@REM 三斜求積
REM #jww
REM #cd
REM #h1 求積する多角形の線を選択してください
REM #1 求積表の左上の点を指示してください
REM #e
WindowsAppJwwSansya.exe
