import re,subprocess
excl=set()
reasons={}
decl=re.compile(r'error (CS0246|CS0234|CS0535|CS0738|CS0115|CS0534|CS0506|CS0508|CS0462|CS0263|CS0737|CS0538|CS0539|CS0540|CS0144|CS0509)')
for it in range(30):
    open('excl.props','w').write('<Project>\n  <ItemGroup>\n'+''.join('    <Compile Remove="%s" />\n'%f for f in sorted(excl))+'  </ItemGroup>\n</Project>\n')
    out=subprocess.run(['timeout','600','dotnet','build','--no-dependencies','Scratch116.csproj'],capture_output=True,text=True).stdout
    errs=sorted(set(l for l in out.split('\n') if ' error ' in l))
    files=set()
    for l in errs:
        if decl.search(l):
            m=re.match(r'\s*(/work/main/116_Studio/src/[^(]+)\(',l)
            if m:
                f=m.group(1).replace('/work/main/116_Studio/src/','../src/'); files.add(f)
                reasons.setdefault(f,l.split('error ')[1].split('[')[0][:150])
    print(it,len(errs),len(files),flush=True)
    if not files:
        open('body_errors.txt','w').write('\n'.join(errs))
        break
    excl|=files
open('excluded.txt','w').write('\n'.join(f+'  :: '+reasons.get(f,'') for f in sorted(excl)))
