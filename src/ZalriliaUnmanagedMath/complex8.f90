! ZalriliaUnmanagedMath, complex(4) (Complex) routines for MatrixComplex and VectorComplex.
! Arrays arrive row-major: an R x C array is declared here as a(C, R). Element-wise routines
! treat every array as rows*cols values in a row.

! C = A + B
subroutine c8add(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    complex(4) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) + b(1:rows*cols)
end subroutine c8add

! C = A - B
subroutine c8subtract(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    complex(4) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) - b(1:rows*cols)
end subroutine c8subtract

! C = A * B, element by element (complex product)
subroutine c8multiplyterm(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    complex(4) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) * b(1:rows*cols)
end subroutine c8multiplyterm

! C = A / B, element by element
subroutine c8divideterm(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    complex(4) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) / b(1:rows*cols)
end subroutine c8divideterm

! C (m x n) = A (m x k) times B (k x n); C may be the same array as A or B.
subroutine c8multiply(a, b, m, k, n, c)
    implicit none
    integer :: m, k, n
    complex(4) :: a(k, m), b(n, k), c(n, m)
    complex(4), allocatable :: t(:, :)
    allocate(t(n, m))
    t = matmul(b, a)
    c = t
end subroutine c8multiply

! A = A * s
subroutine c8scale(a, rows, cols, s)
    implicit none
    integer :: rows, cols
    complex(4) :: a(*), s
    a(1:rows*cols) = a(1:rows*cols) * s
end subroutine c8scale

! A = A + o
subroutine c8offset(a, rows, cols, o)
    implicit none
    integer :: rows, cols
    complex(4) :: a(*), o
    a(1:rows*cols) = a(1:rows*cols) + o
end subroutine c8offset

! Square n x n, transposed in place.
subroutine c8transpose(a, n)
    implicit none
    integer :: n
    complex(4) :: a(n, n)
    a = transpose(a)
end subroutine c8transpose

! Out (cols x rows) = transpose of A (rows x cols).
subroutine c8recttranspose(a, rows, cols, out)
    implicit none
    integer :: rows, cols
    complex(4) :: a(cols, rows), out(rows, cols)
    out = transpose(a)
end subroutine c8recttranspose

! Gauss-Jordan inversion with partial pivoting. Returns 0, or the step k whose pivot is zero
! (the matrix is singular), leaving A as it was.
integer function c8invert(a, n)
    implicit none
    integer :: n
    complex(4) :: a(n, n)
    complex(4), allocatable :: w(:, :), inv(:, :), row(:)
    real(4) :: tolerance
    complex(4) :: factor
    integer :: i, k, p
    c8invert = 0
    if (n < 1) return
    allocate(w(n, n), inv(n, n), row(n))
    w = a
    inv = 0
    do i = 1, n
        inv(i, i) = 1
    end do
    tolerance = n * epsilon(1.0_4) * maxval(abs(w))
    do k = 1, n
        p = k - 1 + maxloc(abs(w(k:n, k)), 1)
        if (abs(w(p, k)) <= tolerance) then
            c8invert = k
            return
        end if
        if (p /= k) then
            row = w(k, :); w(k, :) = w(p, :); w(p, :) = row
            row = inv(k, :); inv(k, :) = inv(p, :); inv(p, :) = row
        end if
        factor = w(k, k)
        w(k, :) = w(k, :) / factor
        inv(k, :) = inv(k, :) / factor
        do i = 1, n
            if (i /= k) then
                factor = w(i, k)
                w(i, :) = w(i, :) - factor * w(k, :)
                inv(i, :) = inv(i, :) - factor * inv(k, :)
            end if
        end do
    end do
    a = inv
end function c8invert

! Determinant by elimination with partial pivoting on a copy of A.
complex(4) function c8detrmt(a, n)
    implicit none
    integer :: n
    complex(4) :: a(n, n)
    complex(4), allocatable :: w(:, :), row(:)
    integer :: i, k, p
    allocate(w(n, n), row(n))
    w = a
    c8detrmt = 1
    do k = 1, n
        p = k - 1 + maxloc(abs(w(k:n, k)), 1)
        if (w(p, k) == 0) then
            c8detrmt = 0
            return
        end if
        if (p /= k) then
            row = w(k, :); w(k, :) = w(p, :); w(p, :) = row
            c8detrmt = -c8detrmt
        end if
        c8detrmt = c8detrmt * w(k, k)
        do i = k + 1, n
            w(i, k:n) = w(i, k:n) - w(i, k) / w(k, k) * w(k, k:n)
        end do
    end do
end function c8detrmt

! Mean of X(first..last), 1-based and inclusive; 0 for an empty range.
complex(4) function c8average(x, first, last)
    implicit none
    integer :: first, last
    complex(4) :: x(*)
    c8average = 0
    if (last >= first) c8average = sum(x(first:last)) / (last - first + 1)
end function c8average

! A = conjugate of A
subroutine c8conjugate(a, rows, cols)
    implicit none
    integer :: rows, cols
    complex(4) :: a(*)
    a(1:rows*cols) = conjg(a(1:rows*cols))
end subroutine c8conjugate

! Smallest and largest of q(X(i)), i = 1..n, where q is chosen by VectorComplex.WhichOne:
! 0 magnitude, 1 real part, 2 imaginary part, 3 phase in degrees (-180..180).
subroutine c8minmax(x, n, mn, mx, which)
    implicit none
    integer :: n, which
    complex(4) :: x(*)
    real(4) :: mn, mx
    real(4), allocatable :: q(:)
    real(8), parameter :: degreesPerRadian = 180d0 / acos(-1d0)
    if (n < 1) return
    allocate(q(n))
    select case (which)
    case (0)
        q = abs(x(1:n))
    case (1)
        q = real(x(1:n))
    case (2)
        q = aimag(x(1:n))
    case default
        q = real(degreesPerRadian * atan2(real(aimag(x(1:n)), 8), real(real(x(1:n)), 8)), 4)
    end select
    mn = minval(q)
    mx = maxval(q)
end subroutine c8minmax

! Cross power spectrum S(i) = X(i) * conjugate(Y(i)); S may be the same array as X.
subroutine computexps(x, y, n, s)
    implicit none
    integer :: n
    complex(4) :: x(*), y(*), s(*)
    s(1:n) = x(1:n) * conjg(y(1:n))
end subroutine computexps

! Where abs(V(i))**2 > abs(Acc(i))**2, Acc(i) = V(i).
subroutine peakhold(acc, v, n)
    implicit none
    integer :: n
    complex(4) :: acc(*), v(*)
    integer :: i
    do i = 1, n
        if (real(v(i))**2 + aimag(v(i))**2 > real(acc(i))**2 + aimag(acc(i))**2) acc(i) = v(i)
    end do
end subroutine peakhold
