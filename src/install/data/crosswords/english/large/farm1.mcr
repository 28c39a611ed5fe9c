-1
CAT
cat.wav
image
cat.png

0
-1
-1
-1


False
False
False
False
True
False
-1
CAT

letter

C
0
-1
0
-1
c

False
False
False
False
False
False
-1
CAT

letter

A
0
-1
1
-1
a

False
False
False
False
False
False
-1
CAT

letter

T
0
-1
2
-1
t

False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1
SUN
sun.wav
image
sun.png

5
-1
-1
-1


False
False
False
False
False
True
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1
DOG
dog.wav
image
dog.png

9
-1
-1
-1


False
False
False
False
True
False
-1
DOG

letter

D
9
-1
0
-1
d

False
False
False
False
False
False
-1
DOG

letter

O
9
-1
1
-1
o

False
False
False
False
False
False
-1
DOG

letter

G
9
-1
2
-1
g

False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1
SUN

letter

S
5
-1
0
-1
s

False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1
SUN

letter

U
5
-1
1
-1
u

False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1





-1
-1
-1
-1


False
False
False
False
False
False
-1
HEN
hen.wav
image
hen.png

29
-1
-1
-1


False
False
False
False
True
False
-1
HEN

letter

H
29
-1
0
-1
h

False
False
False
False
False
False
-1
HEN

letter

E
29
-1
1
-1
e

False
False
False
False
False
False
-1
SUN

letter

N
5
29
2
2
n
n
False
False
False
False
False
False
-1
