#!/usr/bin/env bash
# Lays the sample configuration out in a program's working directory (default: .) so that Mono 6.8
# finds it at the fixed paths the code uses. With MONO_IOMAP=all a file is opened at
# C:/SOLDAREN/... below the working directory, but File.Exists and Path.Combine look for names
# that hold the backslashes literally ("C:\SOLDAREN\SitePBM.xml"), so those names are links.
set -euo pipefail
src="$(cd "$(dirname "$0")" && pwd)"
cd "${1:-.}"
mkdir -p C:/SOLDAREN/Replic
cp -n "$src/SitePBM.xml" C:/SOLDAREN/
cp -n "$src/Replic/Conexoes.xml" C:/SOLDAREN/Replic/
ln -sfn C: c:
ln -sfn C:/SOLDAREN 'C:\SOLDAREN'
ln -sfn C:/SOLDAREN/Replic 'C:\SOLDAREN\Replic'
ln -sf C:/SOLDAREN/SitePBM.xml 'C:\SOLDAREN\SitePBM.xml'
for n in 'C:\SOLDAREN\Replic\Conexoes.xml' 'c:\SOLDAREN\Replic\Conexoes.xml'; do ln -sf C:/SOLDAREN/Replic/Conexoes.xml "$n"; done
