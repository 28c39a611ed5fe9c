-1
PIG
pig.wav
image
pig.png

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
PIG

letter

P
0
-1
0
-1
p

False
False
False
False
False
False
-1
PIG

letter

I
0
-1
1
-1
i

False
False
False
False
False
False
-1
PIG

letter

G
0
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
COW
cow.wav
image
cow.png

4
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
COW

letter

C
4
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
DOG
dog.wav
image
dog.png

20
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
20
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
COW

letter

O
4
20
1
1
o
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
20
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
BUS
bus.wav
image
bus.png

27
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
BUS

letter

B
27
-1
0
-1
b

False
False
False
False
False
False
-1
BUS

letter

U
27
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
BUS

letter

S
27
-1
2
-1
s

False
False
False
False
False
False
-1
COW

letter

W
4
-1
2
-1
w

False
False
False
False
False
False
-1
